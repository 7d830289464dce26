// Stand-in for the CAD system's action recorder module: its messages and questions. Shown on the command line: a question is
// answered there (Yes or No).
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.MacroRecorder
{
    public class TaskDialogUtil
    {
        public enum NameAlreadyExistsChoice
        {
            Cancel,
            Ok,
            DoNotReplaceMacro,
        }

        public enum ConfirmDeletionOfActionMacroChoice
        {
            Cancel = 1002,
            Delete = 1001,
        }

        public bool DuringWPFLayoutUpdating { get; set; }

        private static void Show(string message)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n" + message + "\n");
        }

        private static bool Ask(string question)
        {
            var options = new PromptKeywordOptions("");
            options.SetMessageAndKeywords(question + " [Yes/No]", "Yes No");
            options.Keywords.Default = "No";
            PromptResult result = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.GetKeywords(options);
            return result.Status == PromptStatus.OK && result.StringResult == "Yes";
        }

        public void Error(bool modal, string message)
        {
            Show(message);
        }

        public void Error(bool modal, object owner, string message)
        {
            Show(message);
        }

        public void UnableToAccessDefaultFolder(bool modal)
        {
            Show(string.Format(LocalResources.ERROR_NO_FOLDER, Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("ACTRECPATH")));
        }

        public void InvalidName(bool modal, object owner, MacroNameStatus status)
        {
            Show(LocalResources.ERROR_INVALID_NAME);
        }

        public void ConflictWithCommandName(bool modal, object owner)
        {
            Show(LocalResources.ERROR_COMMAND_NAME);
        }

        public void FileNameAlreadyExists(bool modal, object owner, string fileName, string fullName)
        {
            Show(string.Format(LocalResources.ERROR_FILE_EXISTS, fullName));
        }

        public NameAlreadyExistsChoice NameAlreadyExists(bool modal, object owner, string name)
        {
            return Ask(string.Format(LocalResources.QUESTION_REPLACE, string.IsNullOrEmpty(name) ? "of that name" : "named " + name)) ? NameAlreadyExistsChoice.Ok : NameAlreadyExistsChoice.DoNotReplaceMacro;
        }

        public ConfirmDeletionOfActionMacroChoice ConfirmDeletionOfActionMacro(bool modal, string name)
        {
            return ConfirmDeletionOfActionMacro(modal, name, null);
        }

        public ConfirmDeletionOfActionMacroChoice ConfirmDeletionOfActionMacro(bool modal, string name, object owner)
        {
            return Ask(string.Format(LocalResources.QUESTION_DELETE, name)) ? ConfirmDeletionOfActionMacroChoice.Delete : ConfirmDeletionOfActionMacroChoice.Cancel;
        }

        public ConfirmDeletionOfActionMacroChoice ConfirmMultipleDeletion(bool modal, object owner)
        {
            return ConfirmDeletionOfActionMacro(modal, "the selected macros", owner);
        }

        public ConfirmDeletionOfActionMacroChoice ConfirmDeletionOfItem(bool modal, string label)
        {
            return ConfirmDeletionOfActionMacro(modal, label, null);
        }

        public void ValueTypeMismatch(bool modal)
        {
            Show(LocalResources.ERROR_VALUE_TYPE);
        }
    }
}
