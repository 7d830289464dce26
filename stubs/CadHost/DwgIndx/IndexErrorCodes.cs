// Stand-in for the CAD system's drawing-indexing runtime: the results of an index extraction.
namespace Autodesk.AutoCAD.DwgIndx
{
    public enum IndexErrorCodes
    {
        SUCCESS = 0,
        INTERNAL_ERROR = 1,
        INVALID_ARGUMENT_OPTIONS_INVALID = 2,
        OPEN_DWG_FILE_FAIL = 3,
        FAILURE_WHILE_EXTRACTING_INDEX = 4,
    }
}
