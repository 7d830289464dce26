// Stand-in for the CAD system's drawing-indexing runtime: the kind of an indexed property's value.
namespace Autodesk.AutoCAD.DwgIndx
{
    public enum IndexObjectPropertyType
    {
        INDEXOBJECTPROPERTYTYPE_STRING,
        INDEXOBJECTPROPERTYTYPE_TABLE,
    }
}
