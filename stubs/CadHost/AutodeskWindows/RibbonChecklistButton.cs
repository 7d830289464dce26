// Stand-in for the CAD system: a ribbon button with a drop-down list of items that can each be checked
// (the host's WPF ribbon library).
using System.Collections.ObjectModel;

namespace Autodesk.Windows
{
    public class RibbonChecklistButton : RibbonCommandItem
    {
        public Collection<RibbonItem> Items { get; } = new Collection<RibbonItem>();

        public override void CopyFrom(RibbonItem source)
        {
            base.CopyFrom(source);
            Items.Clear();
            foreach (RibbonItem item in ((RibbonChecklistButton)source).Items)
                Items.Add(item);
        }
    }
}
