// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Collections.Generic;

namespace DevExpress.Utils
{
    /// <summary>A tool tip made of items; its text is the items' text, one per line.</summary>
    public class SuperToolTip
    {
        private readonly List<ToolTipItem> items = new List<ToolTipItem>();

        public List<ToolTipItem> Items
        {
            get { return items; }
        }

        public override string ToString()
        {
            return string.Join("\n", items.ConvertAll(i => i.Text).ToArray());
        }
    }
}
