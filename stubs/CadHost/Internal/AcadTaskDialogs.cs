// Stand-in for the CAD system: the task dialogs kept in the host's resource file, which plug-ins show by id. The
// stand-in holds the scale list's reset question (metric 1001, imperial 1002, both 1003, Cancel 2), the recover-all
// warning (Recover, 1001, goes on; Cancel, 1002, stops) and the layout export's
// dialogs (shown by name: their texts are in AutodeskWindows/TaskDialog), the names of part 021's dialogs (shown
// by their name, see TaskDialog) and its dialogs for names that are refused (shown as WinForms message boxes).
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Internal
{
    public static class AcadTaskDialogs
    {
        public const int ScaleListResetScaleList = 1;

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
            if (source == Source() && id == ScaleListResetScaleList)
            {
                var reset = new Autodesk.Windows.TaskDialog { WindowTitle = "Annotation Scale List", ContentText = "Reset the scale list to the default scales? Scales in use are kept." };
                reset.Buttons.Add(new System.Collections.Generic.KeyValuePair<int, string>(1001, "Reset to metric scales"));
                reset.Buttons.Add(new System.Collections.Generic.KeyValuePair<int, string>(1002, "Reset to imperial scales"));
                reset.Buttons.Add(new System.Collections.Generic.KeyValuePair<int, string>(1003, "Reset to metric and imperial scales"));
                reset.Buttons.Add(new System.Collections.Generic.KeyValuePair<int, string>(2, "Cancel"));
                return reset;
            }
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

        public const string AcDxWizardQuitWizard = "AcDxWizardQuitWizard";
        public const string AcDxWizardUnsavedDrawing = "AcDxWizardUnsavedDrawing";
        public const string AcDxWizardDataExtractionFilesNotFound = "AcDxWizardDataExtractionFilesNotFound";
        public const string AcDxWizardRemoveDrawing = "AcDxWizardRemoveDrawing";
        public const string AcDxWizardRemoveDrawings = "AcDxWizardRemoveDrawings";
        public const string AcDxWizardRemoveFolder = "AcDxWizardRemoveFolder";

        /// <summary>The button of the unsaved drawing dialog that saves the drawing (Yes).</summary>
        public const int AcDxWizardUnsavedDrawing_SaveDrawingButon = 6;

        /// <summary>
        /// The title and name go into a WinForms message box with an OK button and an error icon,
        /// and the owner handle is never used. The host instead shows these name errors as task
        /// dialogs over the owner window. The two methods below do the same.
        /// </summary>
        public static void ShowDuplicateNameErrorTD(string title, string name, IntPtr owner)
        {
            MessageBox.Show("The name \"" + name + "\" is already in use.", title, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public static void ShowInvalidNameEmptyNameTD(string title, string what, IntPtr owner)
        {
            MessageBox.Show("The " + what + " may not be empty.", title, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public static void ShowInvalidNameUnsupportedCharactersTD(string title, string what, IntPtr owner)
        {
            MessageBox.Show("The " + what + " holds characters that are not allowed.", title, MessageBoxButtons.OK, MessageBoxIcon.Error);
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
