// Stand-in for the CAD system's drawing-indexing runtime: the file-level index payload.
namespace Autodesk.AutoCAD.DwgIndx
{
    public class FileData
    {
        public string Path { get; set; } = "";

        public byte[] Thumbnail { get; set; }

        public Property[] Properties { get; set; } = new Property[0];
    }
}
