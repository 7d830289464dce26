using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.Reflection;

namespace Galtarix.AscentCapture.UserInterface.Tests
{
	/// <summary>
	/// Prints a ListViewPrinter's document into bitmaps, page by page, through the document's own
	/// BeginPrint and PrintPage handlers. Mono answers page settings only for an installed printer
	/// and this machine has none, so Mono's printing services are first made to see one printer
	/// (named "Test") that the page settings of the printer's page setup use.
	/// </summary>
	static class Printing
	{
		private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

		public static Bitmap[] Pages(ListViewPrinter oPrinter, Rectangle oPage, Rectangle oMargins)
		{
			PrintDocument oDocument = (PrintDocument)Field(oPrinter, "m_oPrintDoc");
			PageSettings oSettings = ((System.Windows.Forms.PageSetupDialog)Field(oPrinter, "m_oPageSetupDlg")).PageSettings;
			Type oUnix = typeof(PrinterSettings).Assembly.GetType("System.Drawing.Printing.PrintingServicesUnix");
			if (oUnix != null)
			{
				oUnix.GetField("cups_installed", Any).SetValue(null, true);
				if (oUnix.GetField("installed_printers", Any).GetValue(null) == null)
					oUnix.GetField("installed_printers", Any).SetValue(null, new Hashtable());
				((Hashtable)oUnix.GetField("installed_printers", Any).GetValue(null))["Test"] = "Test";
				typeof(PrinterSettings).GetField("printer_name", Any).SetValue(oSettings.PrinterSettings, "Test");
			}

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
		/// Whether anything was drawn on the page. Mono's drawing draws nothing once a page scale is
		/// set, so only the title and the footer, drawn before the code sets one, can be seen.
		/// </summary>
		public static bool Drawn(Bitmap oPage)
		{
			for (int x = 0; x < oPage.Width; x += 2)
				for (int y = 0; y < oPage.Height; y += 2)
					if (oPage.GetPixel(x, y).ToArgb() != Color.White.ToArgb())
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
