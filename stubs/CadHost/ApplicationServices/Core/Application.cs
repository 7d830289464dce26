// Stand-in for the CAD system: the core application object that holds the open documents.
namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static class Application
    {
        public static DocumentCollection DocumentManager { get; internal set; } = new DocumentCollection();

        /// <summary>The host's main window (no native window here).</summary>
        public static Autodesk.AutoCAD.Windows.Window MainWindow { get; } = new Autodesk.AutoCAD.Windows.Window("CadHost");

        /// <summary>A system variable of the active drawing; DWGNAME, DWGPREFIX and DWGTITLED come from its file.</summary>
        public static object GetSystemVariable(string name)
        {
            var db = DocumentManager.MdiActiveDocument?.Database;
            if (db == null)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NoDocument);
            switch (name.ToUpperInvariant())
            {
                case "DWGNAME": return db.Filename.Length == 0 ? DocumentManager.MdiActiveDocument.Name : System.IO.Path.GetFileName(db.Filename);
                case "DWGPREFIX": return db.Filename.Length == 0 ? "" : System.IO.Path.GetDirectoryName(db.Filename) + System.IO.Path.DirectorySeparatorChar;
                case "DWGTITLED": return (short)(db.Filename.Length == 0 ? 0 : 1);
            }
            try
            {
                return db.GetSystemVariable(name);
            }
            catch (System.ArgumentException)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
            }
        }
    }
}
