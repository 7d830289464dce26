// Stand-in for the CAD system: where an extraction's output goes (the spelling is the host's).
namespace Autodesk.AutoCAD.DataExtraction
{
    [System.Flags]
    public enum DxOuputFlags
    {
        None = 0,
        InsertTable = 1,
        ExportFile = 2
    }
}
