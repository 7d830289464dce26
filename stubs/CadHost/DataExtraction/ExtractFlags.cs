// Stand-in for the CAD system: what a data extraction takes from the drawings (bits of a template's flags).
namespace Autodesk.AutoCAD.DataExtraction
{
    [System.Flags]
    public enum ExtractFlags
    {
        None = 0,
        /// <summary>Blocks inserted inside the blocks that are found are found too.</summary>
        ExtractNestedBlocks = 1,
        /// <summary>Blocks inserted inside external references are found too.</summary>
        ExtractBlocksInXRefs = 4,
        FilePath = 8,
        FileReference = 16,
        Line = 32,
        Header = 64
    }
}
