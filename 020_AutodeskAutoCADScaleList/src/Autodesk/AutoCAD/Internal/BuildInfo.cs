namespace Autodesk.AutoCAD.Internal
{
  // Define some constants to have code compile
  internal static class BuildInfo
  {
    /// <summary>
    /// Native database module name, kept here as a constant.
    /// </summary>
    public const string DllName_AcDb = "acdb25.dll";
  } //class
} //internal
