// Stand-in for the CAD system's drawing-indexing runtime: what the extractor can index for a file extension.
namespace Autodesk.AutoCAD.DwgIndx
{
    public class FileExtensionConfig
    {
        public string FileExtension { get; set; }

        public string FriendlyName { get; set; }

        public bool SupportsDeepIndexing { get; set; }

        public bool SupportsFullContents { get; set; }

        public DeepIndexObjectType[] DeepIndexObjectTypes { get; set; }
    }
}
