using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Forms;
using Xunit;

namespace Galtarix.RENLETEC.Tests
{
	public class ConfigAndErrorTests
	{
		public ConfigAndErrorTests()
		{
			Install.Ensure();
		}

		[Fact]
		public void ACConfigSavesAndLoadsUnderTheServerConfigFolder()
		{
			string strServer = Path.Combine(Install.Root, "Other");
			IACConfig oConfig = new ACConfig();
			oConfig.Initialize(strServer, null);
			Assert.Equal("<ACConfig />", oConfig.Read());

			oConfig.Write("<ACConfig><Server Name=\"SRV01\" /></ACConfig>");
			Assert.True(File.Exists(Path.Combine(strServer, "Config", "ACConfig.xml")));
			IACConfig oDefault = new ACConfig();
			oDefault.Initialize("", "");
			oDefault.Write("<ACConfig><Reporting Enable=\"1\" /></ACConfig>");

			oConfig = new ACConfig();
			oConfig.Initialize(strServer, null);
			Assert.Equal("<ACConfig><Server Name=\"SRV01\" /></ACConfig>", oConfig.Read());
			Assert.Equal("<ACConfig><Reporting Enable=\"1\" /></ACConfig>",
				File.ReadAllText(Path.Combine(AscentInfo.ServerPath, "Config", "ACConfig.xml")));
		}

		[Fact]
		public void DorvolinExceptionFormatsItsResourceText()
		{
			DorvolinException oExc = new DorvolinException("Galtarix.RENLETEC.Xml", this, 113,
				new TestRes().GetString(113), DorvolinResourceManager.GetObjArray("Batch", "Root"));
			Assert.Equal("Galtarix.RENLETEC.Xml: Child Batch not found in Root.", oExc.Message);
			Assert.Equal(typeof(ConfigAndErrorTests).FullName, oExc.Source);

			DorvolinException oWrapped = new DorvolinException("RPTVIEW", oExc);
			Assert.Equal(113, oWrapped.Error);
			Assert.Equal("RPTVIEW: Child Batch not found in Root.", oWrapped.Message);
			Assert.Equal(unchecked((int)0x80004005), new DorvolinException("RPTVIEW", new COMException("x", unchecked((int)0x80004005))).Error);
		}

		[Fact]
		public void ProductTokensAreReplacedInFormsAndMenus()
		{
			Assert.Equal("Ascent Capture Report Viewer", DorvolinResourceManager.ReplaceProductTokens("{ProductName} Report Viewer"));
			using (Form oForm = new Form { Text = "{ProductName} Database Utility" })
			{
				Label oLabel = new Label { Text = "About {ProductName}" };
				MenuStrip oMenu = new MenuStrip();
				ToolStripMenuItem oHelp = new ToolStripMenuItem("Help");
				oHelp.DropDownItems.Add("About {ProductName}...");
				oMenu.Items.Add(oHelp);
				oForm.Controls.Add(oLabel);
				oForm.Controls.Add(oMenu);

				DorvolinFormResourceManager.ReplaceProductTokens(oForm);
				Assert.Equal("Ascent Capture Database Utility", oForm.Text);
				Assert.Equal("About Ascent Capture", oLabel.Text);
				Assert.Equal("About Ascent Capture...", oHelp.DropDownItems[0].Text);
			}
		}
	}
}
