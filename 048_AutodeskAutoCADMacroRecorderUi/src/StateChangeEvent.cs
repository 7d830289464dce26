/*
 * Identifies the kind of UI state change carried in state-change event args; numbering starts at
 * one.
 */
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public enum StateChangeEvent
    {
        Reset = 1,
        Switch = 2,
        SelectedNodeChanged = 3,
        ComboBoxSelectionChanged = 4,
        UserInputButtonChanged = 5,
        Null = 6
    }
}
