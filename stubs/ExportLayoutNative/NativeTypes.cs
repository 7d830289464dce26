// Stand-in for the native half of the layout export module: the native classes that part 034's
// wrappers hold pointers to. Here a pointer is the handle of the host's managed object (see Module1).
namespace Acad
{
    /// <summary>The native status codes; 0 is success.</summary>
    public enum ErrorStatus
    {
        eOk = 0,
    }
}

public struct AcDbDatabase
{
}

public struct AcDbClassIterator
{
}

public struct NativeBlock24A
{
}

public struct AcDbDimAssoc
{
    public enum RotatedDimType
    {
        kUnknown = 0,
        kParallel = 1,
        kPerpendicular = 2,
    }
}
