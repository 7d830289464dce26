// Stand-in for the CAD system: a block's attribute, found as a property of the block's type.
namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class BlockAttributePropertyDescriptor : DxPropertyDescriptor
    {
        internal BlockAttributePropertyDescriptor(string tag)
            : base(tag, tag, "Attribute")
        {
        }
    }
}
