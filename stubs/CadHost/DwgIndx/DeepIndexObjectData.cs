// Stand-in for the CAD system's drawing-indexing runtime: the index payload of one object of a drawing.
using System;

namespace Autodesk.AutoCAD.DwgIndx
{
    public class DeepIndexObjectData
    {
        public string Id { get; set; }

        public string ParentId { get; set; }

        public string TextContent { get; set; }

        public string Name { get; set; }

        public string ApplicationData { get; set; }

        public string ContentLanguage { get; set; }

        public byte[] Thumbnail { get; set; }

        public Property[] Properties { get; set; }

        public string ObjectTypeSystemName { get; set; }

        public string ObjectTypeSystemDisplayName { get; set; }

        public IntPtr DbOldIdPtr { get; set; }
    }
}
