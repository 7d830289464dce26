/*
 * Contract for accepting pasted text, raising a handleable PreviewPaste event.
 */
using System.ComponentModel;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    internal interface IPasteText
    {
        void PasteText(string text);
        event HandledEventHandler PreviewPaste;
    }
}
