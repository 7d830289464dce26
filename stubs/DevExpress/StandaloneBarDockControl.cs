// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    /// <summary>
    /// A dock control placed anywhere on a form; it lays the visible items of its bar out one
    /// under the other (or side by side when not vertical), each at least its MinSize.
    /// </summary>
    public class StandaloneBarDockControl : BarDockControl
    {
        private readonly AppearanceObject appearance;

        public StandaloneBarDockControl()
        {
            appearance = new AppearanceObject(this);
        }

        internal Bar Bar { get; set; }

        public AppearanceObject Appearance
        {
            get { return appearance; }
        }

        public bool AutoSizeInLayoutControl { get; set; }

        public bool IsVertical { get; set; }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            if (Bar == null)
            {
                return;
            }

            int indent = Bar.BarItemVertIndent;
            int offset = indent;
            foreach (LinkPersistInfo link in Bar.LinksPersistInfo)
            {
                Control c = link.Item.Control;
                if (link.Item.Visibility == BarItemVisibility.Never)
                {
                    continue;
                }

                int height = System.Math.Max(link.Item.MinSize.Height, 40);
                if (IsVertical)
                {
                    c.SetBounds(2, offset, ClientSize.Width - 4, height);
                    offset += height + indent;
                }
                else
                {
                    int width = System.Math.Max(link.Item.MinSize.Width, 80);
                    c.SetBounds(offset, 2, width, ClientSize.Height - 4);
                    offset += width + indent;
                }
            }
        }
    }
}
