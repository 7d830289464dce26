/*
 * Holds a constant naming the acdb25.dll library for other code.
 */
namespace Autodesk.AutoCAD.Internal;

internal static class BuildInfo
{
    public const string DllName_AcDb = "acdb25.dll";
}
