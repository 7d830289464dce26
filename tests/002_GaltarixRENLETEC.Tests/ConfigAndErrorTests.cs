using System.Windows.Forms;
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
