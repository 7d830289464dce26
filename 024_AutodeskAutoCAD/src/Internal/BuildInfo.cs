/*
 * Holds the file name of the acdb25.dll library as a constant.
 */
using System.Runtime.CompilerServices;

namespace Autodesk.AutoCAD.Internal
{
    internal static class BuildInfo
    {
        public const string DllName_AcDb = "acdb25.dll";
    }
}
