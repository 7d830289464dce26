/*
 * Holds a native DLL file name as a compile-time constant.
 */
namespace Autodesk.AutoCAD.Internal
{
    static class BuildInfo
    {
        // DLL names
        public const string DllName_AcDb = "acdb25.dll";
    }
}
