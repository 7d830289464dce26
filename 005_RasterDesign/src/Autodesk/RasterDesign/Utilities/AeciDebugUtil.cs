/*
 * Holds the shared bLoadedAeciIbUi flag, which MgdApiArx.Terminate reads and clears, and a helper
 * that writes a message to the active document's command line.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
namespace Autodesk.RasterDesign.Utilities
{
	public class AeciAppFrameUtil
	{
		public static bool bLoadedAeciIbUi = false;
	}
}
namespace Autodesk.RasterDesign.Utilities
{
	public class AeciDebugUtil
	{
		public static void PrintLn(string content)
		{
			if (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument != null)
			{
				Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("\n" + content + "\n");
			}
		}
	}
}
