// Stand-in for the CAD system: a dynamic block's property. The stand-in's drawings hold no dynamic
// blocks, so no scan finds one.
namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DynamicBlockPropertyDescriptor : DxPropertyDescriptor
    {
        private DynamicBlockPropertyDescriptor(string name)
            : base(name, name)
        {
        }
    }
}
