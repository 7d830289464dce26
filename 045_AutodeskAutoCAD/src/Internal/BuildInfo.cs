namespace Autodesk.AutoCAD.Internal
{
	/// <summary>
	/// A const value is compiled into every place that uses it.
	/// </summary>
	internal static class BuildInfo
	{
		// The name of the AcRecoverAll AcDb private interface dll for this release.
		public const string DllName_AcDb = "acdb25.dll";
	}
}
