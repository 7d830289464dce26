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
                return source == Source() ? AuthoringTaskDialogs.Create(id) : null;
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

        public const int AcAuthEnvironLookupParameterNotDefined = 10;
        public const int AcAuthEnvironNoErrorsFound = 11;
        public const int AcAuthEnvironBTableInvalidCharacter = 20;
        public const int AcAuthEnvironBTableOutofValueSet = 21;
        public const int AcAuthEnvironBTableNoErrorsFound = 22;
        public const int AcAuthEnvironBTableAuditCellNotMatchConstant = 23;
        public const int AcAuthEnvironBTableAuditDunplicateRow = 24;
        public const int AcAuthEnvironBTableAuditDunplicateRow_DeleteRowButon = 2401;
        public const int AcAuthEnvironBTableAuditReferenceNotFound = 25;
        public const int AcAuthEnvironBTableAuditEmptyCell = 26;
        public const int AcAuthEnvironBTableAuditDefinitionNotMatch = 27;
        public const int AcAuthEnvironBTableAuditDefinitionNotMatch_AddRowButon = 2701;
        public const int AcAuthEnvironBTableAuditNotInValueSet = 28;
        public const int AcAuthEnvironBTableAuditNotInValueSet_UpdateValueButon = 2801;
        public const int AcAuthEnvironBTableAuditNotInValueSetAndReadOnly = 29;
        public const int AcAuthEnvironBTableAuditCellEvalError = 30;
        public const int AcAuthEnvironBTableErrorClosing = 31;
        public const int AcAuthEnvironBTableErrorClosing_SaveTheBTableButon = 3101;
        public const int AcAuthEnvironBTablePasteError = 32;
        public const int AcAuthEnvironBTablePasteError_ContinuePasteButon = 3201;
    }
}
