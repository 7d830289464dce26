/*
 * Holds the native AutoCAD database library file name as a constant.
 */
namespace Autodesk.AutoCAD.Internal {
    internal static class BuildInfo {
        public const string DllName_AcDb = "acdb25.dll";
    }
}
