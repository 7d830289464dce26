// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
    /// <summary>Holds the bars, items and dock controls of a form.</summary>
    public class BarManager : Component, ISupportInitialize
    {
        private readonly List<Bar> bars = new List<Bar>();
        private readonly List<BarItem> items = new List<BarItem>();
        private readonly List<BarDockControl> dockControls = new List<BarDockControl>();

        public BarManager(IContainer container)
        {
            container.Add(this);
        }

        public List<Bar> Bars
        {
            get { return bars; }
        }

        public List<BarItem> Items
        {
            get { return items; }
        }

        public List<BarDockControl> DockControls
        {
            get { return dockControls; }
        }

        public bool AllowCustomization { get; set; }

        public bool AllowMoveBarOnToolbar { get; set; }

        public bool AllowQuickCustomization { get; set; }

        public Control Form { get; set; }

        public Bar MainMenu { get; set; }

        public int MaxItemId { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }
}
