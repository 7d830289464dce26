// Stand-in for the CAD system's user interface library: a tooltip's request for its content.
using System;

namespace Autodesk.Internal.Windows
{
    public class NeedToolTipEventArgs : EventArgs
    {
        internal NeedToolTipEventArgs(object owner, object ownerItem)
        {
            Owner = owner;
            OwnerItem = ownerItem;
        }

        public object Owner { get; }

        public object OwnerItem { get; }

        public object Content { get; set; }
    }
}
