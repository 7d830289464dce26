/*
 * Builds one test installation per process. The static constructor runs once and wipes and
 * recreates the folders under the temp path, then writes the registry values that point at them.
 * Ensure does nothing: calling it only makes sure that constructor has run before a test reads the
 * settings. Parallel test runs are turned off for the assembly because every test shares these
 * folders and registry keys.
 */
using System.IO;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Galtarix.RENLETEC.Tests
{
	/// <summary>
	/// A test installation: server, local and program folders (two language packs, one with its
	/// satellite folder) and the registry settings that point at them, written before any read.
	/// </summary>
	static class Install
	{
		public static readonly string Root = Path.Combine(Path.GetTempPath(), "002_GaltarixRENLETEC.Tests");
		public static readonly string Server = Path.Combine(Root, "Server");
		public static readonly string Local = Path.Combine(Root, "Local");
		public static readonly string Exe = Path.Combine(Root, "Bin");

		static Install()
		{
			// Deleting the whole tree first leaves no files from an earlier run behind.
			if (Directory.Exists(Root))
				Directory.Delete(Root, true);
			Directory.CreateDirectory(Server);
			Directory.CreateDirectory(Local);
			// Only de-DE gets a satellite folder, while both de and fr get language files.
			Directory.CreateDirectory(Path.Combine(Exe, "de-DE"));
			Directory.CreateDirectory(Path.Combine(Exe, "Languages"));
			File.WriteAllText(Path.Combine(Exe, "Languages", "de.xml"), "<Language id=\"de-DE\">Deutsch</Language>");
			File.WriteAllText(Path.Combine(Exe, "Languages", "fr.xml"), "<Language id=\"fr-FR\">Francais</Language>");
			// Any ServerPath under HKCU is removed, so only the machine-wide value set below is
			// present.
			using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(AscentInfo.AscentHKCU))
				oKey.DeleteValue("ServerPath", false);
			using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(AscentInfo.AscentHKLM))
			{
				oKey.SetValue("ServerPath", Server);
				// LocalPath names a folder that is never created.
				oKey.SetValue("LocalPath", Path.Combine(Root, "Missing"));
				oKey.SetValue("ExePath", Exe);
				oKey.SetValue("StationID", "SCAN01");
			}
		}

		public static void Ensure()
		{
		}
	}
}
