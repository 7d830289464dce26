namespace Autodesk.AutoCAD.Internal
{
    /// <summary>
    /// Declares AutoCAD BuildInfo  interface.
    /// </summary>
    internal static class BuildInfo
    {
        /// <summary>
        /// Required for the acdb25 managed assembly.
        /// </summary>
        public const string DllName_AcDb = "acdb25.dll";
    }
}
