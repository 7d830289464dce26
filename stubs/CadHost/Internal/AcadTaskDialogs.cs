// Stand-in for the CAD system: the task dialogs kept in the host's resource file, which plug-ins show by id. The
// stand-in holds the recover-all warning (Recover, 1001, goes on; Cancel, 1002, stops) and the layout export's
// dialogs (shown by name: their texts are in AutodeskWindows/TaskDialog).
namespace Autodesk.AutoCAD.Internal
{
    public static class AcadTaskDialogs
    {
        public const int RecoverAllWarning = 101;

        public const string ExportLayoutFileCreated = "ExportLayoutFileCreated";

        public const string ExportLayoutFileCreatedSDI = "ExportLayoutFileCreatedSDI";

        /// <summary>The host's resource file of task dialogs.</summary>
        public static string Source()
        {
            return "CadHost.TaskDialogs";
        }

        internal static Autodesk.Windows.TaskDialog Create(string source, int id)
        {
            if (source != Source() || id != RecoverAllWarning)
                return null;
            var dialog = new Autodesk.Windows.TaskDialog
            {
                WindowTitle = "Recover All",
                MainInstruction = "Recover the drawing and all the drawings that it references?",
                ContentText = "Each drawing is opened with recovery, audited and saved back; the report lists what was found.",
                VerificationText = "Always recover all the drawings",
            };
            dialog.Buttons.Add(new System.Collections.Generic.KeyValuePair<int, string>(1001, "Recover"));
            dialog.Buttons.Add(new System.Collections.Generic.KeyValuePair<int, string>(1002, "Cancel"));
            return dialog;
        }
    }
}
