// Stand-in for the CAD system: the host's own commands that the runner runs beside the plug-ins':
// QSAVE saves the active drawing to its file, SAVEAS to the file typed at the prompt, CLOSE closes it
// (without saving), OPEN opens the drawing typed at the prompt. Each tells the plug-ins through the
// host's events (the database's save events, the document collection's and the file operations').
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace CadHost
{
    public static class HostCommands
    {
        [CommandMethod("CadHost", "QSAVE", "QSAVE", CommandFlags.Modal)]
        public static void QuickSave()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            if (doc.IsReadOnly)
            {
                doc.Editor.WriteMessage("\n" + doc.Name + " is read-only: it can't be saved to its file.\n");
                return;
            }
            doc.Database.Save(doc.Database.Filename);
            doc.Editor.WriteMessage("\nSaved " + doc.Database.Filename + "\n");
        }

        [CommandMethod("CadHost", "SAVEAS", "SAVEAS", CommandFlags.Modal)]
        public static void SaveAs()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            PromptResult file = doc.Editor.GetString(new PromptStringOptions("\nSave drawing as: ") { AllowSpaces = true });
            if (file.Status != PromptStatus.OK)
                return;
            doc.Database.Save(System.IO.Path.GetFullPath(file.StringResult));
            doc.Editor.WriteMessage("\nSaved " + doc.Database.Filename + "\n");
        }

        [CommandMethod("CadHost", "OPEN", "OPEN", CommandFlags.Modal)]
        public static void Open()
        {
            Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
            PromptResult file = ed.GetString(new PromptStringOptions("\nDrawing to open: ") { AllowSpaces = true });
            if (file.Status == PromptStatus.OK)
                Application.DocumentManager.Open(file.StringResult, false);
        }

        [CommandMethod("CadHost", "CLOSE", "CLOSE", CommandFlags.Modal)]
        public static void Close()
        {
            Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
        }
    }
}
