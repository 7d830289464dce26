/*
 * Holds a native DLL file name as a const, which callers copy in at compile time.
 */
namespace Autodesk.AutoCAD.Internal
{
    internal static class BuildInfo
    {
        public const string DllName_AcDb = "acdb25.dll";
    }
}
