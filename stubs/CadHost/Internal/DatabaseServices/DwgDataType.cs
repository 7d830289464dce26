// Stand-in for the CAD system: the type codes of values in the drawing database (of a parameter, a lookup column, a block properties table cell).
namespace Autodesk.AutoCAD.Internal.DatabaseServices
{
    /// <summary>
    /// Values are fixed codes, so 7 and 14 to 18 are deliberately absent.
    /// </summary>
    public enum DwgDataType
    {
        DwgNull = 0,
        DwgReal = 1,
        DwgInt32 = 2,
        DwgInt16 = 3,
        DwgInt8 = 4,
        DwgText = 5,
        DwgBChunk = 6,
        DwgHardOwnershipId = 8,
        DwgSoftOwnershipId = 9,
        DwgHardPointerId = 10,
        DwgSoftPointerId = 11,
        Dwg3Real = 12,
        DwgBool = 13,
        DwgNotRecognized = 19
    }
}
