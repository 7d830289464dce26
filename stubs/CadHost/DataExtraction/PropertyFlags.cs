// Stand-in for the CAD system: the state of an extraction column.
namespace Autodesk.AutoCAD.DataExtraction
{
    [System.Flags]
    public enum PropertyFlags
    {
        Enabled = 1,
        UserSelected = 2,
        SystemSelected = 4
    }
}
