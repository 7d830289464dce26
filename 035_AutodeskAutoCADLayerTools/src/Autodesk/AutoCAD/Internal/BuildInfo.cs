namespace Autodesk.AutoCAD.Internal
{
    internal static class BuildInfo
    {
        /// <summary>
        /// DLL name for AutoCAD Main Database, platform independent.
        /// </summary>
        public const string DllName_AcDb = "acdb25.dll";
    }
}
