// Stand-in for the CAD system's action recorder module: its texts.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public static class LocalResources
    {
        public const string SPECIFY_BASE_POINT = "Specify base point: ";
        public const string ERROR_FILE_READONLY = "The file {0} is read-only.";
        public const string ERROR_FILE_OSRESERVED = "The file name {0} is reserved by the system.";
        internal const string ERROR_NO_FOLDER = "The action macro folder {0} cannot be reached (ACTRECPATH).";
        internal const string ERROR_INVALID_NAME = "The action macro name is not valid: it is empty, too long or holds characters that a name can't hold.";
        internal const string ERROR_COMMAND_NAME = "The action macro name is the name of a command.";
        internal const string ERROR_FILE_EXISTS = "The file {0} exists already.";
        internal const string ERROR_VALUE_TYPE = "The value is not of the type that the input needs.";
        internal const string QUESTION_REPLACE = "An action macro {0} exists already. Replace it?";
        internal const string QUESTION_DELETE = "Delete {0}?";
        internal const string PAUSE_FOR_INPUT = "Pause for user input:";
    }
}
