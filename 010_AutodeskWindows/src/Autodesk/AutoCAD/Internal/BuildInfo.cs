/*
 * Holds one constant naming a native DLL file for library-name use.
 */
namespace Autodesk.AutoCAD.Internal
{
    internal static class BuildInfo
    {
        public const string DllName_AcDb = "acdb25.dll";
    }
}
