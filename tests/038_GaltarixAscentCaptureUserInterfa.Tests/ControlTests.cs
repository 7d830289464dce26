using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Galtarix.RENLETEC.Configuration;
using Xunit;

namespace Galtarix.AscentCapture.UserInterface.Tests
{
	public class ControlTests
	{
		public ControlTests()
		{
			Install.Ensure();
		}

		[Fact]
		public void DialogPersistSavesAndRestoresCheckBoxesAndRadioButtons()
		{
			using (Form oForm = new Form { Name = "OptionsForm" })
			{
				GroupBox oGroup = new GroupBox();
				CheckBox chkLog = new CheckBox { Name = "chkLog" };
				RadioButton optFast = new RadioButton { Name = "optFast", Checked = true };
				RadioButton optSafe = new RadioButton { Name = "optSafe" };
				oGroup.Controls.AddRange(new Control[] { chkLog, optFast, optSafe });
				oForm.Controls.Add(oGroup);
				DialogPersist oPersist = new DialogPersist("038 Tests");

				chkLog.Checked = true;
				optSafe.Checked = true;
				oPersist.SaveStates(oForm);
				chkLog.Checked = false;
				optFast.Checked = true;
				oPersist.RetrieveStates(oForm);
				Assert.Equal(new[] { true, false, true }, new[] { chkLog.Checked, optFast.Checked, optSafe.Checked });

				// Values stored as text count as checked when they read "True" in any case.
				AscentInfo.SetSubKeyValue("038 Tests\\OptionsForm", "chkLog", "TRUE", true);
				AscentInfo.SetSubKeyValue("038 Tests\\OptionsForm", "optSafe", "yes", true);
				chkLog.Checked = false;
				oPersist.RetrieveStates(oForm);
				Assert.Equal(new[] { true, false }, new[] { chkLog.Checked, optSafe.Checked });
			}
		}

		[Fact]
		public void NumericUpDownWithSelectSelectsItsTextOnEntryAndTakesDigitsOnly()
		{
			using (Form oForm = new Form())
			{
				Button oOther = new Button();
				Probe oNumber = new Probe { Maximum = 1000, Value = 250, Top = 40 };
				oForm.Controls.AddRange(new Control[] { oOther, oNumber });
				string strSelected = null;
				Install.Show(oForm, oForm.ShowDialog, () => true, () =>
				{
					oOther.Focus();
					oNumber.Focus();
					TextBox oText = oNumber.Controls.OfType<TextBox>().First();
					strSelected = oText.SelectedText;
					oForm.Close();
				});
				Assert.Equal("250", strSelected);

				Assert.Equal(new[] { true, true, false }, new[] { oNumber.Press('-'), oNumber.Press('.'), oNumber.Press('7') });
				oNumber.NumericOnly = false;
				Assert.False(oNumber.Press('-'));
			}
		}

		[Fact]
		public void ListViewPrinterPreviewsAListPageByPage()
		{
			using (Form oForm = new Form())
			using (ListView oList = new ListView { View = View.Details, Dock = DockStyle.Fill })
			{
				oList.Columns.Add("Name", 400);
				oList.Columns.Add("Value", 400);
				for (int i = 0; i < 40; i++)
					oList.Items.Add(new ListViewItem(new[] { "Item " + i, i.ToString() }));
				oForm.Controls.Add(oList);
				using (ListViewPrinter oPrinter = new ListViewPrinter(oList, "Items") { Footer = "Page {0}" })
				{
					// Rows that do not fit go on to the next page, and a column that does not fit
					// starts a page of its own for the same rows: two columns of two row runs.
					Rectangle oPage = new Rectangle(0, 0, 850, 1100), oMargins = new Rectangle(100, 100, 650, 900);
					Bitmap[] aoPages = Printing.Pages(oPrinter, oPage, oMargins);
					Assert.Equal(4, aoPages.Length);
					Assert.True(aoPages.All(Printing.Drawn));

					// Fitted to the page width, both columns go on each page.
					oPrinter.FitToPage = true;
					Assert.Equal(2, Printing.Pages(oPrinter, oPage, oMargins).Length);

					// Printed through the print dialog to the PDF printer, the pages hold the listed rows,
					// and a print preview after the print draws the pages.
					DateTime dtmStart = DateTime.Now.AddSeconds(-1);
					Printing.Confirm(oPrinter.Print);
					string strPrinted = Printing.Printed(dtmStart);
					Assert.Contains("Item 0", strPrinted);
					Assert.Contains("Item 39", strPrinted);
					Bitmap[] aoPreview = Printing.Preview(oPrinter.PrintPreview);
					Assert.NotEmpty(aoPreview);
					Assert.True(aoPreview.All(Printing.Drawn));
				}

				// A second column wider than the table: the pages hold the first column, and the
				// printing ends there.
				oList.Columns[1].Width = 900;
				using (ListViewPrinter oPrinter = new ListViewPrinter(oList, "Items"))
					Assert.Equal(2, Printing.Pages(oPrinter, new Rectangle(0, 0, 850, 1100), new Rectangle(100, 100, 650, 900)).Length);
			}
		}

		private class Probe : NumericUpDownWithSelect
		{
			/// <summary>Types the key into the control; true when the control rejects it.</summary>
			public bool Press(char cKey)
			{
				KeyPressEventArgs oArgs = new KeyPressEventArgs(cKey);
				OnKeyPress(oArgs);
				return oArgs.Handled;
			}
		}
	}
}
