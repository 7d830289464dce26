#region Using directives


#endregion

namespace Autodesk.AutoCAD.Internal
{
    // This class is only for internal use
    static class BuildInfo
    {
        /// <summary>
        /// Native database library name kept as one constant for the build.
        /// </summary>
        public const string DllName_AcDb = "acdb25.dll";
    }
}
