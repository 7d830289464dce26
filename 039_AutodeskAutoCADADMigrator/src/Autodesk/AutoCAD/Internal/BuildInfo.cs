namespace Autodesk.AutoCAD.Internal
{
    #region Public Definitions

    /// <summary>
    /// This class defines the product names to build
    /// </summary>
    static internal class BuildInfo
    {
        // Build dll constants
        public const string DllName_AcDb = "acdb25.dll";
    }

    #endregion
}
