// Stand-in for the CAD system: the host's internal helpers that plug-ins call: the recover modes of
// opening a drawing, the status bar's progress meter (written to the command line), viewport visual
// styles and views (there is no screen: zoom, pan and orbit are told on the command line).
using System;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.Internal
{
    public static class Utils
    {
        /// <summary>While set, drawings are opened by RECOVERALL.</summary>
        internal static bool RecoverAllMode { get; private set; }

        /// <summary>While set, the next drawing opened is recovered: what can't be read is left out and written to its audit log.</summary>
        internal static bool RecoverRequestedMode { get; private set; }

        public static void SetRecoverAllMode(bool mode)
        {
            RecoverAllMode = mode;
        }

        public static void SetRecoverRequestedMode(bool mode)
        {
            RecoverRequestedMode = mode;
        }

        private static void Tell(string message)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n[" + message + "]");
        }

        private static Database Db => HostApplicationServices.WorkingDatabase;

        public static bool SetApplicationStatusBarProgressMeter(string label, int minPos, int maxPos)
        {
            Tell(label + " (0 of " + maxPos + ")");
            return true;
        }

        public static void SetApplicationStatusBarProgressMeter(int pos)
        {
        }

        public static void RestoreApplicationStatusBar()
        {
        }

        /// <summary>The visual style of the current viewport (VSCURRENT).</summary>
        public static ObjectId GetCurrentViewportVisualStyleId()
        {
            return visualStyleId((string)Db.GetSystemVariable("VSCURRENT"));
        }

        public static void SetCurrentViewportVisualStyle(ObjectId visualStyleId)
        {
            Db.SetSystemVariable("VSCURRENT", visualStyleName(visualStyleId));
        }

        public static ObjectId visualStyleId(string name)
        {
            return Db.VisualStyles.First(v => v.Name.Equals(name, StringComparison.OrdinalIgnoreCase)).ObjectId;
        }

        public static string visualStyleName(ObjectId id)
        {
            return ((DBVisualStyle)id.Database.GetObject(id)).Name;
        }

        public static bool Is3dVisualStyle(string name)
        {
            return Db.VisualStyles.Any(v => v.Is3d && v.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
        }

        public static void Zoom()
        {
            Tell("zoom");
        }

        public static void ZoomObjects(bool perspective)
        {
            Tell("zoom to the selected objects");
        }

        public static void Pan()
        {
            Tell("pan");
        }

        public static void Orbit()
        {
            Tell("orbit");
        }

        public static void VpMaxCommand()
        {
        }

        public static void VpMinCommand()
        {
        }

        /// <summary>The question whether meshes are turned into solids: answered on the command line.</summary>
        public static MeshConversionType ShowMeshConversionTaskDialog()
        {
            PromptResult r = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                .GetKeywords("\nConvert the meshes to solids [Convert/Cancel]", "Convert", "Cancel");
            return r.Status == PromptStatus.OK && r.StringResult == "Convert" ? MeshConversionType.EnclosedSolid : MeshConversionType.Cancel;
        }

        /// <summary>Deletes the drawing's dimensional constraints; the stand-in's drawings hold none, so there is nothing to delete.</summary>
        public static void DeleteDimConstraints(Database db, bool bDeleteAll)
        {
        }

        /// <summary>True when the command runs now, at any depth.</summary>
        public static bool IsCommandActive(string globalName)
        {
            return CadHost.Runner.RunningCommands.Any(c => c.Name.Equals(globalName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>True when a command with any of the flags runs now, at any depth.</summary>
        public static bool IsInCommandStack(Autodesk.AutoCAD.Runtime.CommandFlags flags)
        {
            return CadHost.Runner.RunningCommands.Any(c => (c.Flags & flags) != 0);
        }

        /// <summary>Adds a command while the host runs; it runs as the plug-ins' commands do.</summary>
        public static void AddCommand(string groupName, string globalName, string localName, Autodesk.AutoCAD.Runtime.CommandFlags flags, CommandCallback func)
        {
            CadHost.Runner.SetCommand(globalName, flags, func);
        }

        public static bool IsCommandDefined(string globalName)
        {
            return CadHost.Runner.HasCommand(globalName);
        }

        public static void RemoveCommand(string groupName, string globalName)
        {
            CadHost.Runner.SetCommand(globalName, 0, null);
        }

        /// <summary>The options dialog is the host's; there is none here: the page asked for is named on the command line.</summary>
        public static void InvokeOptionsDialog(string tab, bool modeless, int helpId, bool showTab)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\nOptions: " + tab + "\n");
        }

        /// <summary>The bitmap's size as an image of the graphics system (no pixels are drawn here).</summary>
        public static Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32 ConvertBitmapToAcGiImageBGRA32(System.Drawing.Bitmap bitmap)
        {
            return new Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32(bitmap?.Width ?? 0, bitmap?.Height ?? 0);
        }
    }
}
