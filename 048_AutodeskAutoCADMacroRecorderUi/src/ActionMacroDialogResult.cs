namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// Specifies identifiers to indicate the return value of a dialog box.
    /// </summary>
    public enum ActionMacroDialogResult
    {
        /// <summary>
        /// Explicit values keep the numbers stable if members are reordered.
        /// </summary>
        RecordMacro = 0,
        CancelMacro = 1
    }
}
