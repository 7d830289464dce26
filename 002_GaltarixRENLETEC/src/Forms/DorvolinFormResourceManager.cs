using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.Forms
{
	/// <summary>
	/// Product tokens in the texts of forms and menus, and the OEM images that replace the
	/// built-in ones.
	/// </summary>
	public class DorvolinFormResourceManager
	{
		/// <summary>
		/// Replaces the tokens in the text of the control, its child controls and, for a tool
		/// strip or menu strip, its items.
		/// </summary>
		public static void ReplaceProductTokens(Control oControl)
		{
			oControl.Text = DorvolinResourceManager.ReplaceProductTokens(oControl.Text);
			foreach (Control oChild in oControl.Controls)
				ReplaceProductTokens(oChild);
			if (oControl is ToolStrip)
				ReplaceProductTokens(((ToolStrip)oControl).Items);
		}

		private static void ReplaceProductTokens(ToolStripItemCollection oItems)
		{
			foreach (ToolStripItem oItem in oItems)
			{
				oItem.Text = DorvolinResourceManager.ReplaceProductTokens(oItem.Text);
				if (oItem is ToolStripDropDownItem)
					ReplaceProductTokens(((ToolStripDropDownItem)oItem).DropDownItems);
			}
		}

		/// <summary>
		/// Replaces the tokens in the texts of a main menu's items and their sub items.
		/// </summary>
		public static void ReplaceProductTokens(Menu oMenu)
		{
			foreach (MenuItem oItem in oMenu.MenuItems)
			{
				oItem.Text = DorvolinResourceManager.ReplaceProductTokens(oItem.Text);
				ReplaceProductTokens(oItem);
			}
		}

		/// <summary>
		/// Loads the named image from the OEM folder below the program folder (ExePath\OEM) or
		/// one of its sub folders; null when there is none.
		/// </summary>
		public static Bitmap LoadOEMImage(string strFileName)
		{
			try
			{
				string strOemPath = Path.Combine(AscentInfo.ExePath, "OEM");
				if (!Directory.Exists(strOemPath))
					return null;
				string[] strFiles = Directory.GetFiles(strOemPath, strFileName, SearchOption.AllDirectories);
				return strFiles.Length == 0 ? null : new Bitmap(strFiles[0]);
			}
			catch (System.Exception)
			{
				return null;
			}
		}
	}
}
