// Stand-in for the CAD system: the status codes that its exceptions carry.
namespace Autodesk.AutoCAD.Runtime
{
    public enum ErrorStatus
    {
        InvalidInput = 4,
        NullObjectId = 5,
        WrongObjectType = 6,
        InvalidDxfCode = 35,
        KeyNotFound = 52,
        DuplicateRecordName = 53,
        UnknownHandle = 64,
        RegisteredApplicationIdNotFound = 95,

    }
}
