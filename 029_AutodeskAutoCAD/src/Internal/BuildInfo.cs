/*
 * Holds one native library file name as a compile-time constant.
 */
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.Internal
{
	internal static class BuildInfo
	{
		/// <summary>
		/// Being const, it is copied into referencing assemblies when they compile.
		/// </summary>
		public const string DllName_AcDb = "acdb25.dll";
	}
}
