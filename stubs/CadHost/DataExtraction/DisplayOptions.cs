// Stand-in for the CAD system: how the data extraction wizard shows what it found.
namespace Autodesk.AutoCAD.DataExtraction
{
    [System.Flags]
    public enum DisplayOptions
    {
        None = 0,
        SubEntityHierarchy = 1,
        CurrentDisplay = 2,
        BlockOnly = 4,
        NonBlockOnly = 8,
        ExcludeBlock = 16,
        DisplayUsedTypeOnly = 32,
        IncludingCurrentDrawing = 64
    }
}
