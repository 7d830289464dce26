/*
 * Delegate signatures for UI node selection and UI state-change notifications.
 */
using System;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public delegate void UiNodeSelectedEventHandler(object senderNode, EventArgs ea);
    public delegate void UiStateChangeEventHandler(object sender, UiStateChangeEventArgs ea);
}
