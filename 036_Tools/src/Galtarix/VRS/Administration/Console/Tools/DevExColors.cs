/*
 * Names the color elements, with None first at value 0, so the default value of the enum is None.
 */
using System;

namespace Galtarix.VRS.Administration.Console.Tools
{
    // A collection of values identifying color elements.
    public enum DevExColors
    {
        None,
        Control,
        ControlText,
        DisabledControl,
        DisabledText,
        HideSelection,
        Highlight,
        HighlightText,
        Info,
        InfoText,
        Menu,
        MenuText,
        ReadOnly,
        Window,
        WindowText
    }
}
