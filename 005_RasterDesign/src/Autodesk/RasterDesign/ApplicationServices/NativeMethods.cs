using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.RasterDesign.Utilities;

namespace Autodesk.RasterDesign.ApplicationServices
{
	/// <summary>
	/// The checks that guard a change of the raster settings against the drawing that is active.
	/// </summary>
	internal static class NativeMethods
	{
		/// <summary>
		/// The active document, or null when no drawing is open.
		/// </summary>
		internal static Document GetActiveContext()
		{
			return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
		}

		/// <summary>
		/// Settings may change only while a drawing is open and may be written; with report set, a
		/// refusal is told on the command line.
		/// </summary>
		internal static bool CanModify(Document context, bool report)
		{
			if (context != null && !context.IsReadOnly)
				return true;
			if (report)
				AeciDebugUtil.PrintLn("The raster settings cannot be changed: the drawing is read-only.");
			return false;
		}
	}
}
