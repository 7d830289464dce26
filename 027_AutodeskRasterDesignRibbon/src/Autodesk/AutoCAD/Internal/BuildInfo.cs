/*
 * Provides one compile-time constant naming a native DLL file.
 */
namespace Autodesk.AutoCAD.Internal
{
    internal static class BuildInfo
    {
        public const string DllName_AcDb = "acdb25.dll";
    }
}
