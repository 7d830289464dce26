// Stand-in for the CAD system: the status codes that its exceptions carry.
namespace Autodesk.AutoCAD.Runtime
{
    public enum ErrorStatus
    {
        OK = 0,
        NullObjectId = 5,
        WrongObjectType = 6,
        InvalidDxfCode = 35,
        KeyNotFound = 52,
        DuplicateRecordName = 53,
        UnknownHandle = 64,
        RegisteredApplicationIdNotFound = 95,
        InvalidInput = 100,
        NotApplicable = 101,
        NotImplementedYet = 102,
        WasErased = 103,
        UserBreak = 104,
        DwgNotRecoverable = 105,
    }
}
