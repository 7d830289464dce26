// Stand-in for the CAD system: an attribute definition in a block definition: the tag under which each
// insert of the block holds a value. Drawing file record: ATTDEF <handle> <in block> <tag>
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class AttributeDefinition : Entity
    {
        public string Tag { get; internal set; }

        internal string Write(string owner)
        {
            return "ATTDEF " + ObjectId.Handle + " " + owner + " " + Tag;
        }
    
        public bool Constant { get; set; }
}
}
