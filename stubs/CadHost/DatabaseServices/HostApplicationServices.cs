// Stand-in for the CAD system: the host's services that plug-ins query (product name, the drawing
// that commands work on).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class HostApplicationServices
    {
        public static HostApplicationServices Current { get; } = new HostApplicationServices();

        private static Database workingDatabase;

        /// <summary>The database of the active document, or the one that a plug-in made the working one (until it sets the document's again).</summary>
        public static Database WorkingDatabase
        {
            get => workingDatabase ?? Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database;
            set => workingDatabase = value == Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database ? null : value;
        }

        public string Product => "CadHost";

        /// <summary>The host's key under HKEY_CURRENT_USER, where plug-ins keep their settings.</summary>
        public virtual string UserRegistryProductRootKey => @"Software\CadHost";

        /// <summary>The host's key under HKEY_LOCAL_MACHINE (release and language after the colon).</summary>
        public virtual string MachineRegistryProductRootKey => @"Software\CadHost\R25.1:409";

        /// <summary>The host's folders: the folder of the host program.</summary>
        public virtual string LocalRootFolder => System.AppDomain.CurrentDomain.BaseDirectory;

        public virtual string RoamableRootFolder => System.AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>A support file: the name as it is, else beside the drawing, else in the host's folder; null when none has it.</summary>
        public virtual string FindFile(string fileName, Database database, FindFileHint hint)
        {
            string drawing = database == null || string.IsNullOrEmpty(database.Filename) ? "" : System.IO.Path.GetDirectoryName(database.Filename);
            foreach (string path in new[] { fileName, System.IO.Path.Combine(drawing, System.IO.Path.GetFileName(fileName)), System.IO.Path.Combine(LocalRootFolder, fileName) })
                if (System.IO.File.Exists(path))
                    return System.IO.Path.GetFullPath(path);
            return null;
        }
    }
}
