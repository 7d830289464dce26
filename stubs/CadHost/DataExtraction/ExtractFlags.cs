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
        Header = 64,
        /// <summary>The wizard's names: the objects themselves, blocks in references (and those nested in them).</summary>
        IncludeObjects = 128,
        IncludeReferences = ExtractBlocksInXRefs,
        RecurseIntoReferences = ExtractNestedBlocks,
        kAllBlockNestLevels = ExtractNestedBlocks,
        kExtractFromXrefBlocks = ExtractBlocksInXRefs,
        kCountXrefBlocks = 256,
        /// <summary>Only model space is read, not the blocks' definitions.</summary>
        kModelSpaceOnly = 512
    }
}
