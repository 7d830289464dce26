/*
 * Holds the native database library's file name as a compile-time constant.
 */
namespace Autodesk.AutoCAD.Internal;

using System.Runtime.CompilerServices;




internal static class BuildInfo
{
  public const string DllName_AcDb = "acdb25.dll";
}
