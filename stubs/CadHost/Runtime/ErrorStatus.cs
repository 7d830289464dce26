// Stand-in for the CAD system: the status codes that its exceptions carry.
namespace Autodesk.AutoCAD.Runtime
{
    public enum ErrorStatus
    {
        NullObjectId = 5,
        FileNotFound = 81,
        NoDocument = 156,
        WrongObjectType = 6,
        InvalidDxfCode = 35,
        KeyNotFound = 52,
        DuplicateRecordName = 53,
        UnknownHandle = 64,
        RegisteredApplicationIdNotFound = 95,
    }
}
