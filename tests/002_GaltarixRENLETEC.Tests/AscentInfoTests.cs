using System.IO;
using System.Linq;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.RENLETEC.Tests
{
	public class AscentInfoTests
	{
		public AscentInfoTests()
		{
			Install.Ensure();
		}

		[Fact]
		public void RegistrySettingsRoundTripPerHive()
		{
			// Part 004's two-argument form writes the machine-wide key.
			AscentInfo.SetRegistrySetting("ServerName", "SRV01");
			AscentInfo.SetRegistrySetting("AutomationTest", "1", true);
			AscentInfo.SetSubKeyValue("Dialogs\\Test", "Sort", 3, true);

			Assert.Equal("SRV01", AscentInfo.GetRegistrySetting("ServerName"));
			Assert.Equal("", AscentInfo.GetRegistrySetting("ServerName", true));
			Assert.Equal("1", AscentInfo.GetRegistrySetting("AutomationTest", "0", true));
			Assert.Equal(3, AscentInfo.GetSubKeyValue("Dialogs\\Test", "Sort", true));
			Assert.Equal(7, AscentInfo.GetSubKeyValue("Dialogs\\Missing", "Sort", 7, true));
		}

		[Fact]
		public void PathsComeFromTheRegistryAndAMissingFolderGivesNone()
		{
			Assert.Equal(Install.Server, AscentInfo.ServerPath);
			Assert.Equal(Install.Exe, AscentInfo.ExePath);
			Assert.Equal("", AscentInfo.LocalPath);

			using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(AscentInfo.AscentHKLM))
				oKey.SetValue("LocalPath", Install.Local);
			Assert.Equal(Install.Local, AscentInfo.LocalPath);
		}

		[Fact]
		public void StationIdGetsTheInstanceUnlessTooLong()
		{
			try
			{
				AscentInfo.InstanceID = 3;
				Assert.Equal("SCAN01:Instance 3", AscentInfo.StationID);

				AscentInfo.SetRegistrySetting("StationID", new string('S', 25));
				Assert.Equal(new string('S', 25), AscentInfo.StationID);
			}
			finally
			{
				AscentInfo.InstanceID = 0;
				AscentInfo.SetRegistrySetting("StationID", "SCAN01");
			}
		}

		[Fact]
		public void LanguagesListInstalledPacksWithSatelliteFolders()
		{
			using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(AscentInfo.AscentHKCU))
				oKey.SetValue("CIName", "de-DE");
			try
			{
				Assert.Equal("de-DE", AscentInfo.GetCultureInfoName());
				var oLanguages = AscentInfo.GetAvailableLanguages();

				Assert.Contains("<Language id=\"defaultos\">&lt;Windows display language&gt;</Language>", oLanguages[0]);
				Assert.Equal(new[] { "de-DE", "en-US" }, oLanguages.Skip(1).Select(s => s.Split('"')[5]).ToArray());
				Assert.Equal("de-DE", AscentInfo.FindLanguagePackPath("de-DE"));
				Assert.Equal("", AscentInfo.FindLanguagePackPath("fr-FR"));
			}
			finally
			{
				using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(AscentInfo.AscentHKCU))
					oKey.DeleteValue("CIName", false);
			}
		}
	}
}
