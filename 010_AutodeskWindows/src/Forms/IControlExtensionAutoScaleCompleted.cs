/*
 * Declares an interface whose implementers expose one plain EventHandler event.
 */
using System;

namespace Autodesk.Windows.Forms
{
    internal interface IControlExtensionAutoScaleCompleted
    {
        event EventHandler ControlAutoScaleCompleted;
    }
}
