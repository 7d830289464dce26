/*
 * Tests AscentInfo's station ID and language-pack lookups against the registry values and folders
 * written by Install. Each test restores in finally whatever it changed, so later tests see
 * Install's values again.
 */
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
		public void StationIdGetsTheInstanceUnlessTooLong()
		{
			try
			{
				AscentInfo.InstanceID = 3;
				// With instance 3, ":Instance 3" follows the station ID SCAN01.
				Assert.Equal("SCAN01:Instance 3", AscentInfo.StationID);

				AscentInfo.SetRegistrySetting("StationID", new string('S', 25));
				// A 25-character station ID comes back without the instance suffix.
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
				// Splitting an entry on quotes puts its id in the sixth piece. fr.xml is present
				// but its satellite folder is not, and fr-FR is left out.
				Assert.Equal(new[] { "de-DE", "en-US" }, oLanguages.Skip(1).Select(s => s.Split('"')[5]).ToArray());
				Assert.Equal("de-DE", AscentInfo.FindLanguagePackPath("de-DE"));
				// A language with no pack gives an empty string, not null.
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
