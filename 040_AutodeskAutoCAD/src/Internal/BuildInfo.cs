namespace Autodesk.AutoCAD.Internal
{
	/// <summary>
	/// Provides easy to use constants for all the product versions and branches.
	/// </summary>
	static class BuildInfo
	{
		/// <summary>
		/// The file name is kept as a constant so it can be used wherever a compile-time string is
		/// required.
		/// </summary>
		public const string DllName_AcDb = "acdb25.dll";
	}
}
