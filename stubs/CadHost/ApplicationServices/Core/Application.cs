// Stand-in for the CAD system: the core application object that holds the open documents.
namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static class Application
    {
        public static DocumentCollection DocumentManager { get; internal set; } = new DocumentCollection();

        /// <summary>A system variable of the active drawing.</summary>
        public static object GetSystemVariable(string name)
        {
            return DocumentManager.MdiActiveDocument.Database.GetSystemVariable(name);
        }

        public static void SetSystemVariable(string name, object value)
        {
            DocumentManager.MdiActiveDocument.Database.SetSystemVariable(name, value);
        }
    }
}
