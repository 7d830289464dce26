// Stand-in for the CAD system: an attribute of a block reference (a line of text with a tag).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class AttributeReference : DBText
    {
        public string Tag { get; set; }

        public bool Invisible { get; set; }

        public bool IsMTextAttribute { get; set; }

        public MText MTextAttribute { get; set; }
    }
}
