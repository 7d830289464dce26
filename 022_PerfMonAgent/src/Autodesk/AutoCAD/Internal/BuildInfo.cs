using System;

namespace Autodesk.AutoCAD.Internal
{
  /// <summary>
  /// Build/version utility methods.
  /// </summary>

  static class BuildInfo
  {
    /// <summary>
    /// Names the database library file that this build expects to find.
    /// </summary>
    public const String DllName_AcDb = "acdb25.dll";
  }
}
