// Stand-in for the CAD system: the sheet set manager's helpers. A sheet set file (.dst) here is plain
// text: one drawing path a line, relative to the file's folder; the table gets each full path as a key.
using System.Collections;
using System.IO;

namespace Autodesk.AutoCAD.Internal
{
    public static class AcSmUtils
    {
        public static void GetDrawingsFromSheetSet(string sheetSetFile, Hashtable drawings)
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(sheetSetFile));
            foreach (string line in File.ReadAllLines(sheetSetFile))
                if (line.Trim().Length > 0 && !drawings.ContainsKey(Path.GetFullPath(Path.Combine(folder, line.Trim()))))
                    drawings.Add(Path.GetFullPath(Path.Combine(folder, line.Trim())), Path.GetFileNameWithoutExtension(line.Trim()));
        }
    }
}
