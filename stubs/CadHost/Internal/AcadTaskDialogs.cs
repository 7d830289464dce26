// Stand-in for the CAD system: the host's task dialogs that plug-ins show by id (their texts are in AutodeskWindows/TaskDialog).
namespace Autodesk.AutoCAD.Internal
{
    public static class AcadTaskDialogs
    {
        public const string ExportLayoutFileCreated = "ExportLayoutFileCreated";

        public const string ExportLayoutFileCreatedSDI = "ExportLayoutFileCreatedSDI";

        /// <summary>Where the dialogs are defined: the host itself.</summary>
        public static string Source() => typeof(AcadTaskDialogs).Assembly.Location;
    }
}
