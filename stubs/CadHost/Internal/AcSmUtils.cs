// Stand-in for the CAD system: its sheet set helpers. A sheet set is a .dst file; the sheet set manager
// (a palette of the host, not rebuilt) is told on the command line which sheet set it opens. A sheet set
// file (.dst) here is plain text: one drawing path a line, relative to the file's folder.
using System;
using System.Collections;
using System.IO;

namespace Autodesk.AutoCAD.Internal
{
    public static class AcSmUtils
    {
        public static bool IsSheetSet(string path)
        {
            return path != null && path.EndsWith(".dst", StringComparison.OrdinalIgnoreCase);
        }

        public static void OpenSheetSet(string path)
        {
            if (!System.IO.File.Exists(path))
                throw new System.IO.FileNotFoundException("No sheet set " + path, path);
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n[sheet set manager: " + path + "]");
        }

        public static void GetDrawingsFromSheetSet(string sheetSetFile, Hashtable drawings)
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(sheetSetFile));
            foreach (string line in File.ReadAllLines(sheetSetFile))
                if (line.Trim().Length > 0 && !drawings.ContainsKey(Path.GetFullPath(Path.Combine(folder, line.Trim()))))
                    drawings.Add(Path.GetFullPath(Path.Combine(folder, line.Trim())), Path.GetFileNameWithoutExtension(line.Trim()));
        }
    }
}
