using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Drawing.Printing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface.Tests
{
	/// <summary>
	/// Prints a ListViewPrinter's document into bitmaps, page by page, through the document's own
	/// BeginPrint and PrintPage handlers, or reads the pages of a print preview. Mono answers page
	/// settings only for an installed printer: the page settings are the default printer's, CUPS's
	/// PDF printer (see .ci/run).
	/// </summary>
	static class Printing
	{
		private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

		public static Bitmap[] Pages(ListViewPrinter oPrinter, Rectangle oPage, Rectangle oMargins)
		{
			PrintDocument oDocument = (PrintDocument)Field(oPrinter, "m_oPrintDoc");
			PageSettings oSettings = ((PageSetupDialog)Field(oPrinter, "m_oPageSetupDlg")).PageSettings;

			Invoke(oDocument, "OnBeginPrint", new PrintEventArgs());
			var oPages = new System.Collections.Generic.List<Bitmap>();
			PrintPageEventArgs oArgs;
			do
			{
				// A page in hundredths of an inch, as a printer's page is: one pixel each.
				Bitmap oBitmap = new Bitmap(oPage.Width, oPage.Height);
				oBitmap.SetResolution(100, 100);
				using (Graphics oGraphics = Graphics.FromImage(oBitmap))
				{
					oGraphics.Clear(Color.White);
					oArgs = new PrintPageEventArgs(oGraphics, oMargins, oPage, oSettings);
					Invoke(oDocument, "OnPrintPage", oArgs);
				}
				oPages.Add(oBitmap);
			}
			while (oArgs.HasMorePages && oPages.Count < 50);
			return oPages.ToArray();
		}

		/// <summary>
		/// Runs the action that opens a print preview and returns the pages that the preview drew. The
		/// preview is closed once it has pages, or after 20 seconds with what stands in front of it.
		/// </summary>
		public static Bitmap[] Preview(Action oOpen)
		{
			Bitmap[] aoPages = new Bitmap[0];
			DateTime dtmGiveUp = DateTime.Now.AddSeconds(20);
			Form[] aoBefore = Application.OpenForms.Cast<Form>().ToArray();
			Timer oTimer = new Timer { Interval = 100 };
			oTimer.Tick += (s, e) =>
			{
				// Copies of the pages that Mono's preview control has made (it keeps them in a field of its own
				// and lets them go with the preview).
				PrintPreviewDialog oPreview = Application.OpenForms.OfType<PrintPreviewDialog>().FirstOrDefault();
				var aoInfos = oPreview == null ? null : (PreviewPageInfo[])Field(oPreview.PrintPreviewControl, "page_infos");
				if (aoInfos != null)
					aoPages = aoInfos.Select(o => new Bitmap(o.Image)).ToArray();
				if (aoPages.Length == 0 && DateTime.Now < dtmGiveUp)
					return;
				oTimer.Stop();
				foreach (Form oForm in Application.OpenForms.Cast<Form>().Except(aoBefore).Where(o => o.Visible).Reverse().ToArray())
					oForm.Close();
			};
			oTimer.Start();
			oOpen();
			return aoPages;
		}

		/// <summary>
		/// Runs the action that opens a dialog and presses the dialog's OK button once it shows.
		/// </summary>
		public static void Confirm(Action oOpen)
		{
			Form[] aoBefore = Application.OpenForms.Cast<Form>().ToArray();
			using (Timer oTimer = new Timer { Interval = 100 })
			{
				oTimer.Tick += (s, e) =>
				{
					Form oDialog = Application.OpenForms.Cast<Form>().Except(aoBefore).FirstOrDefault(o => o.AcceptButton != null);
					if (oDialog == null)
						return;
					oTimer.Stop();
					oDialog.AcceptButton.PerformClick();
				};
				oTimer.Start();
				oOpen();
			}
		}

		/// <summary>
		/// The text of the PDF file that the default printer has written into ~/PDF since the given
		/// time, or an empty text when none comes within 90 seconds.
		/// </summary>
		public static string Printed(DateTime dtmStart)
		{
			// The printer writes into the home folder that the system gives the user, whatever HOME the tests set.
			string strHome = File.ReadAllLines("/etc/passwd").Select(o => o.Split(':')).First(o => o[0] == Environment.UserName)[5];
			string strFolder = Path.Combine(strHome, "PDF");
			for (DateTime dtmGiveUp = DateTime.Now.AddSeconds(90); DateTime.Now < dtmGiveUp; System.Threading.Thread.Sleep(500))
			{
				string strFile = Directory.Exists(strFolder) ? new DirectoryInfo(strFolder).GetFiles("*.pdf")
					.Where(o => o.LastWriteTime > dtmStart).Select(o => o.FullName).FirstOrDefault() : null;
				if (strFile == null)
					continue;
				System.Threading.Thread.Sleep(1000);
				using (Process oText = Process.Start(new ProcessStartInfo("pdftotext", "\"" + strFile + "\" -") { UseShellExecute = false, RedirectStandardOutput = true }))
					return oText.StandardOutput.ReadToEnd();
			}
			return string.Empty;
		}

		/// <summary>Whether the page holds the list's table: the grey of its header row.</summary>
		public static bool Drawn(Bitmap oPage)
		{
			for (int x = 0; x < oPage.Width; x += 2)
				for (int y = 0; y < oPage.Height; y += 2)
					if (oPage.GetPixel(x, y).ToArgb() == Color.LightGray.ToArgb())
						return true;
			return false;
		}

		private static object Field(object oObject, string strName)
		{
			return oObject.GetType().GetField(strName, Any).GetValue(oObject);
		}

		private static void Invoke(object oObject, string strMethod, object oArgs)
		{
			try
			{
				typeof(PrintDocument).GetMethod(strMethod, Any).Invoke(oObject, new[] { oArgs });
			}
			catch (TargetInvocationException e)
			{
				System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
			}
		}
	}
}
