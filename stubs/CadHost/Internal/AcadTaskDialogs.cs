// Stand-in for the CAD system: the names of its task dialogs and its dialogs for names that are
// refused (shown as WinForms message boxes).
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Internal
{
    public static class AcadTaskDialogs
    {
        public const string AcDxWizardQuitWizard = "AcDxWizardQuitWizard";
        public const string AcDxWizardUnsavedDrawing = "AcDxWizardUnsavedDrawing";
        public const string AcDxWizardDataExtractionFilesNotFound = "AcDxWizardDataExtractionFilesNotFound";
        public const string AcDxWizardRemoveDrawing = "AcDxWizardRemoveDrawing";
        public const string AcDxWizardRemoveDrawings = "AcDxWizardRemoveDrawings";
        public const string AcDxWizardRemoveFolder = "AcDxWizardRemoveFolder";

        /// <summary>The button of the unsaved drawing dialog that saves the drawing (Yes).</summary>
        public const int AcDxWizardUnsavedDrawing_SaveDrawingButon = 6;

        /// <summary>The file of the host's task dialogs.</summary>
        public static string Source()
        {
            return "CadHost.taskdialogs";
        }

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
    }
}
