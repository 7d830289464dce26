// Stand-in for the CAD system: the status codes that its exceptions carry.
namespace Autodesk.AutoCAD.Runtime
{
    public enum ErrorStatus
    {
        OK = 0,
        NotImplemented = 3,
        InvalidInput = 4,
        NotApplicable = 7,
        NullEntityPointer = 8,
        NullObjectPointer = 9,
        TransactionError = 10,
        InvalidExtents = 11,
        NotThatKindOfClass = 12,
        DuplicateKey = 13,
        FilerError = 14,
        FontExpected = 15,
        InvalidBlockName = 16,
        NilPlotStyleTypeError = 17,
        OpenFile = 18,
        XRefId = 19,
        XRefNotAllowed = 20,
        FileSharingViolation = 21,
        UnsupportedContents = 22,
        WasErased = 23,
        NoDatabase = 24,
        NullObjectId = 5,
        WrongObjectType = 6,
        InvalidDxfCode = 35,
        KeyNotFound = 52,
        DuplicateRecordName = 53,
        UnknownHandle = 64,
        RegisteredApplicationIdNotFound = 95,
        NotImplementedYet = 102,
        UserBreak = 104,
        DwgNotRecoverable = 105,
    }
}
