// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Collections.Generic;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    /// <summary>
    /// A bar: its linked items are shown, one under the other, on its standalone dock control.
    /// </summary>
    public class Bar
    {
        private readonly List<LinkPersistInfo> links = new List<LinkPersistInfo>();
        private readonly AppearanceObject appearance = new AppearanceObject();
        private readonly OptionsBar optionsBar = new OptionsBar();
        private readonly ToolTip toolTip = new ToolTip();
        private StandaloneBarDockControl dockControl;

        public AppearanceObject Appearance
        {
            get { return appearance; }
        }

        public OptionsBar OptionsBar
        {
            get { return optionsBar; }
        }

        public List<LinkPersistInfo> LinksPersistInfo
        {
            get { return links; }
        }

        public string BarName { get; set; }

        public string Text { get; set; }

        public int BarItemVertIndent { get; set; }

        public int DockCol { get; set; }

        public int DockRow { get; set; }

        public BarDockStyle DockStyle { get; set; }

        /// <summary>Setting it places the linked items on that dock control.</summary>
        public StandaloneBarDockControl StandaloneBarDockControl
        {
            get { return dockControl; }
            set
            {
                dockControl = value;
                foreach (LinkPersistInfo link in links)
                {
                    link.Item.Bar = this;
                    SetToolTip(link.Item);
                    if (dockControl != null)
                    {
                        dockControl.Controls.Add(link.Item.Control);
                    }
                }
                if (dockControl != null)
                {
                    dockControl.Bar = this;
                }
            }
        }

        internal void SetToolTip(BarItem item)
        {
            toolTip.SetToolTip(item.Control, item.SuperTip == null ? null : item.SuperTip.ToString());
        }
    }
}
