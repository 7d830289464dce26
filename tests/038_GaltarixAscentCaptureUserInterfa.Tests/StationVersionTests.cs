/*
 * Checks the station version dialog and the column sorter it uses. The dialog lists one row per
 * text file in the server's Versions log folder. The constructor refills that folder with three
 * valid files, one with too few fields and one empty file. It also deletes the saved sort under
 * the user's registry key, so each test starts unsorted. The main test sorts through header clicks
 * and uses the context menu for copy, preview, print and help. It checks after closing that the
 * sort was stored and is reapplied when the dialog opens again.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.AscentCapture.UserInterface.Tests
{
	public class StationVersionTests
	{
		public StationVersionTests()
		{
			Install.Ensure();
			foreach (string strFile in Directory.GetFiles(Install.Versions))
				File.Delete(strFile);
			// Only each file's first line becomes a row; the second line here is skipped.
			File.WriteAllText(Path.Combine(Install.Versions, "SCAN02.txt"), "Main Site,SCAN02,11.0.0.1,1/5/2026\r\nignored second line\r\n");
			File.WriteAllText(Path.Combine(Install.Versions, "SCAN01.txt"), "Branch,SCAN01,10.5.0.3,12/1/2025\r\n");
			// Fields past the third go to the date column together.
			File.WriteAllText(Path.Combine(Install.Versions, "SCAN03.txt"), "Lab,SCAN03,9.0,2/1/2026,note\r\n");
			// Too few fields, and an empty file: no rows.
			File.WriteAllText(Path.Combine(Install.Versions, "Broken.txt"), "Lab,SCAN04\r\n");
			File.WriteAllText(Path.Combine(Install.Versions, "Empty.txt"), "");
			// Passing false means no exception when the key does not exist yet.
			Registry.CurrentUser.DeleteSubKeyTree(AscentInfo.AscentHKCU + "\\Station Versions", false);
		}

		[Fact]
		public void StationVersionsListSortRememberCopyAndPrint()
		{
			string[] astrLoaded = null, astrUp = null, astrDown = null, astrReopened = null;
			string strCopied = null;
			Bitmap[] aoPages = null;
			DateTime dtmPrinted = DateTime.MaxValue;
			using (StationVersionDlg oDialog = new StationVersionDlg())
			{
				ListView oList = Install.Find<ListView>(oDialog, "lstViewVersions");
				int nResult = 0;
				// ShowStationVersions returns an int, which is kept for the assertion and cast for
				// Install.Show; the condition waits until all three rows have loaded.
				Install.Show(oDialog, () => { nResult = oDialog.ShowStationVersions(); return (DialogResult)nResult; }, () => oList.Items.Count == 3, () =>
				{
					astrLoaded = Rows(oList);
					// Two clicks on column 1, the machine column, sort ascending and then
					// descending.
					Click(oList, 1);
					astrUp = Rows(oList);
					Click(oList, 1);
					astrDown = Rows(oList);

					// After the descending sort, rows 0 and 2 are SCAN03 and SCAN01, so the copy
					// holds a header line plus those two rows, tab-separated and ending in CRLF.
					oList.Items[0].Selected = true;
					oList.Items[2].Selected = true;
					Item(oList, "copyToolStripMenuItem").PerformClick();
					strCopied = Clipboard.GetText();

					// Printing.Preview copies the preview's pages and closes the forms it opened
					// before this returns.
					aoPages = Printing.Preview(() => Item(oList, "printPreviewToolStripMenuItem").PerformClick());
					// Print after the preview, OK in the print dialog, sends the list to the printer.
					dtmPrinted = DateTime.Now.AddSeconds(-1);
					Printing.Confirm(() => Item(oList, "printToolStripMenuItem").PerformClick());
					// Help asks the help finder, which finds no help file beside the test host.
					Install.Find<Button>(oDialog, "cmdHelp").PerformClick();
					Install.Find<Button>(oDialog, "cmdClose").PerformClick();
				});
				// Close ends the dialog with OK, which reaches the caller as the int result.
				Assert.Equal((int)DialogResult.OK, nResult);
			}

			Assert.Equal(3, astrLoaded.Length);
			// The fourth and fifth fields stay joined by their comma in the date column.
			Assert.Contains("Lab|SCAN03|9.0|2/1/2026,note", astrLoaded);
			Assert.Equal(new[] { "SCAN01", "SCAN02", "SCAN03" }, astrUp.Select(s => s.Split('|')[1]));
			Assert.Equal(new[] { "SCAN03", "SCAN02", "SCAN01" }, astrDown.Select(s => s.Split('|')[1]));
			Assert.Equal("Site\tMachine\tVersion\tDate\r\nLab\tSCAN03\t9.0\t2/1/2026,note\r\nBranch\tSCAN01\t10.5.0.3\t12/1/2025\r\n", strCopied);
			Assert.Single(aoPages);
			Assert.True(Printing.Drawn(aoPages[0]));
			string strPrinted = Printing.Printed(dtmPrinted);
			Assert.Contains("SCAN01", strPrinted);
			Assert.Contains("SCAN02", strPrinted);
			Assert.Contains("SCAN03", strPrinted);

			// The sort is saved, and the next opening lists the rows in it.
			Assert.Equal(1, AscentInfo.GetSubKeyValue("Station Versions", "SortKey", true));
			Assert.Equal(1, AscentInfo.GetSubKeyValue("Station Versions", "SortDirection", true));
			using (StationVersionDlg oDialog = new StationVersionDlg())
			{
				ListView oList = Install.Find<ListView>(oDialog, "lstViewVersions");
				Install.Show(oDialog, oDialog.ShowDialog, () => oList.Items.Count == 3, () =>
				{
					astrReopened = Rows(oList);
					oDialog.Close();
				});
			}
			// The reopened dialog applies the stored sort without any clicks.
			Assert.Equal(astrDown, astrReopened);
		}

		[Fact]
		public void DatesSortAsDatesAndOtherTextAsText()
		{
			CultureInfo oCulture = Thread.CurrentThread.CurrentCulture;
			// A fixed culture makes the month-first date strings parse the same on any machine.
			Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
			try
			{
				ListViewItem oDecember = new ListViewItem(new[] { "b", "12/1/2025" });
				ListViewItem oMarch = new ListViewItem(new[] { "B", "3/1/2026" });
				ListViewColumnSorter oSorter = new ListViewColumnSorter { SortColumn = 1, Order = SortOrder.Ascending };
				Assert.True(oSorter.Compare(oDecember, oMarch) < 0);
				oSorter.Order = SortOrder.Descending;
				Assert.True(oSorter.Compare(oDecember, oMarch) > 0);
				oSorter.SortColumn = 0;
				// "b" and "B" compare equal, so text comparison ignores case.
				Assert.Equal(0, oSorter.Compare(oDecember, oMarch));
				oSorter.Order = SortOrder.None;
				// With SortOrder.None every comparison returns 0, whatever the texts.
				Assert.Equal(0, oSorter.Compare(oMarch, new ListViewItem(new[] { "a", "x" })));
			}
			finally
			{
				// Restored in finally so that later tests on this thread keep their culture even
				// if an assertion fails.
				Thread.CurrentThread.CurrentCulture = oCulture;
			}
		}

		private static string[] Rows(ListView oList)
		{
			// Each row becomes its subitem texts joined by "|", in display order.
			return oList.Items.Cast<ListViewItem>()
				.Select(o => string.Join("|", o.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).ToArray();
		}

		/// <summary>A click on a column header, raised as the list raises it.</summary>
		private static void Click(ListView oList, int nColumn)
		{
			// OnColumnClick is protected, so reflection raises ColumnClick just as a header click
			// would.
			typeof(ListView).GetMethod("OnColumnClick", BindingFlags.Instance | BindingFlags.NonPublic)
				.Invoke(oList, new object[] { new ColumnClickEventArgs(nColumn) });
		}

		private static ToolStripItem Item(ListView oList, string strName)
		{
			// Looks menu items up by name in the list's context menu.
			return oList.ContextMenuStrip.Items[strName];
		}
	}
}
