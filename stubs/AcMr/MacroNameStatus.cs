// Stand-in for the CAD system's action recorder module: what a macro name is worth. The user interface's screens name the same
// answers differently, so several names share a value.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public enum MacroNameStatus
    {
        ValidName = 0,
        Valid = 0,
        OK = 0,
        ValidAndDefaultName = 1,
        Empty = 2,
        InvalidCharacters = 3,
        InValidChar = 3,
        ContainsInvalidCharater = 3,
        /// <summary>Another macro has the name.</summary>
        Reserved = 4,
        NameAlreadyInUse = 4,
        NameDuplicatedWithDefaultPath = 4,
        /// <summary>A command has the name.</summary>
        ConflictWithCommand = 5,
        ConflictWithCommandName = 5,
        NameDuplicateWithExistingCommand = 5,
        MacroIsInPlaybackMode = 6,
        InPlayback = 6,
        MacroInPlayback = 6,
        /// <summary>The macro's file may not be written.</summary>
        MacroIsReadOnly = 7,
        ReadOnlyFile = 7,
        ConflictWithReadOnlyFile = 7,
        InRecording = 8,
        MacroInRecording = 8,
        RestrictName = 9,
        OSReserveName = 10,
        OSReservedFile = 11,
        ConflictWithOsFileName = 11,
        TooLong = 12,
        ContainsScript = 13,
    }
}
