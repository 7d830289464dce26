namespace Autodesk.AutoCAD.Internal
{
    /// <summary>
    /// Holds the file name of the database module this build targets.
    /// </summary>
    internal static class BuildInfo
    {
        // Update the following constant when we change AutoCAD versions.
        public const string DllName_AcDb = "acdb25.dll";
    }
}
