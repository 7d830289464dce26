// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System;

namespace DevExpress.XtraBars
{
    public class ItemClickEventArgs : EventArgs
    {
    }
}
