/*
 * On Initialize, loads each app named in requiredApps through the host's DynamicLinker. On
 * Terminate, unloads them and also unloads AeciIbUi when AeciAppFrameUtil.bLoadedAeciIbUi is set.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.RasterDesign.Utilities;

namespace Autodesk.RasterDesign.ApplicationServices
{
	public class MgdApiArx
	{
		private static string[] requiredApps = new string[] { "AeciRibbonUiApi" };

		public static void Initialize()
		{
			LoadModule();
		}

		public static void Terminate()
		{
			for (int i = 0; i < requiredApps.Length; i++)
			{
				SystemObjects.DynamicLinker.UnloadApp(requiredApps[i], false);
			}
			if (AeciAppFrameUtil.bLoadedAeciIbUi)
			{
				SystemObjects.DynamicLinker.UnloadApp("AeciIbUi", false);
				// Cleared so that a second Terminate does not unload AeciIbUi again.
				AeciAppFrameUtil.bLoadedAeciIbUi = false;
			}
		}

		public static void LoadModule()
		{
			for (int i = 0; i < requiredApps.Length; i++)
			{
				SystemObjects.DynamicLinker.LoadApp(requiredApps[i], false, false);
			}
		}
	}
}
