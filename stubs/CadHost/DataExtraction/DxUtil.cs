// Stand-in for the CAD system: the extraction's helpers.
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public static class DxUtil
    {
        /// <summary>Reports the error on the command line.</summary>
        public static void DrawingDataExtractor_OnError(object sender, DxErrorEventArgs e)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n" + e.FileName + ": " + e.Message + "\n");
        }

        /// <summary>The full path of the drawing's file ("" for a drawing never saved).</summary>
        public static string GetDatabaseFilename(Database db)
        {
            return db?.Filename ?? "";
        }

        /// <summary>True for a name that is not empty and holds no character that a file name may not.</summary>
        public static bool IsStringValid(string text)
        {
            return !string.IsNullOrEmpty(text) && text.IndexOfAny(Path.GetInvalidPathChars()) < 0;
        }
    }
}
