// Stand-in for the CAD system: a lookup parameter of a dynamic block (the input of lookup tables).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class BlockLookupParameter : BlockParameter
    {
    }
}
