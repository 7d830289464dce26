// Stand-in for the CAD system: the command-line form of OBJECTSCALE, which the host's native module
// (AcApp.crx, objectScale) runs. The host hands it to that module when it starts. It asks for annotative
// objects, then in turn: Add a named scale to them, Delete one from them (each keeps one scale at
// least), ? lists their scales; an empty answer ends. A name the drawing doesn't have is refused.
using System;
using System.Linq;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;

namespace CadHost
{
    internal static class ObjectScaleCommandLine
    {
        private delegate void Command();

        private static readonly Command Run = ObjectScale;

        [DllImport("AcApp.crx")]
        private static extern void acapp_set_objectscale(Command command);

        /// <summary>Hands the command to the native module; without that module (no C compiler here) there is nothing to hand it to.</summary>
        internal static void Register()
        {
            try
            {
                acapp_set_objectscale(Run);
            }
            catch (Exception ex) when (ex is DllNotFoundException || ex is EntryPointNotFoundException)
            {
            }
        }

        private static void ObjectScale()
        {
            Database db = HostApplicationServices.WorkingDatabase;
            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            PromptSelectionResult selection = ed.GetSelection(new PromptSelectionOptions { MessageForAdding = "\nSelect annotative objects" });
            if (selection.Status != PromptStatus.OK)
                return;
            DBObject[] objects = selection.Value.GetObjectIds().Select(db.GetObject).Where(o => o.Annotative == AnnotativeStates.True).ToArray();
            if (objects.Length < selection.Value.Count)
                ed.WriteMessage((selection.Value.Count - objects.Length) + " object(s) are not annotative.\n");
            if (objects.Length == 0)
                return;
            ObjectContextCollection scales = db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES");
            while (true)
            {
                var options = new PromptKeywordOptions("\nEnter an option [Add/Delete/?]", "Add Delete ?");
                PromptResult option = ed.GetKeywords(options);
                if (option.Status != PromptStatus.OK)
                    return;
                if (option.StringResult == "?")
                {
                    foreach (DBObject o in objects)
                        ed.WriteMessage(o.ObjectId.Handle + ": " + string.Join(", ", o.Contexts) + "\n");
                    continue;
                }
                PromptResult name = ed.GetString("\nEnter named scale to " + (option.StringResult == "Add" ? "add" : "delete"));
                if (name.Status != PromptStatus.OK || name.StringResult.Length == 0)
                    continue;
                ObjectContext scale = scales.GetContext(name.StringResult);
                if (scale == null)
                {
                    ed.WriteMessage("Scale \"" + name.StringResult + "\" not found.\n");
                    continue;
                }
                foreach (DBObject o in objects)
                    if (option.StringResult == "Add")
                        ObjectContexts.AddContext(o, scale);
                    else if (o.Contexts.Count > 1)
                        ObjectContexts.RemoveContext(o, scale);
            }
        }
    }
}
