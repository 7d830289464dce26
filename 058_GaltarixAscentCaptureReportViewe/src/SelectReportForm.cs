/*
 * Dialog that lists reports, shows the description of the selected one and closes with OK only
 * while a report is selected; a double click on the list runs the same OK handler. The caller
 * fills it with AddReport, may preselect a report by file path through SelectedReport, and after
 * it closes reads SelectedReport and ShowSelectFormAtAppStart. Cancel closes it through the form's
 * CancelButton.
 */
using System;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Lists the reports with the description of the one selected; OK (or a double click) picks the
	/// selected report. Whether it shows when the viewer starts is the user's choice.
	/// </summary>
	public class SelectReportForm : HelpForm
	{
		private System.Windows.Forms.Label lblReports;
		private System.Windows.Forms.ListBox lstReports;
		private System.Windows.Forms.Label lblDescription;
		private System.Windows.Forms.CheckBox chkShowAtStart;
		private System.Windows.Forms.Button cmdOK;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.Button cmdHelp;

		/// <summary>A report of the list: its file, title and description.</summary>
		private class ReportEntry
		{
			internal string FilePath;
			internal string Title;
			internal string Description;

			/// <summary>
			/// The list box shows each entry through ToString, so it lists titles.
			/// </summary>
			public override string ToString()
			{
				return Title;
			}
		}

		public SelectReportForm() : base((int)ReportViewerRes.HelpIDs.SelectReportForm)
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelectReportForm));
			this.lblReports = new System.Windows.Forms.Label();
			this.lstReports = new System.Windows.Forms.ListBox();
			this.lblDescription = new System.Windows.Forms.Label();
			this.chkShowAtStart = new System.Windows.Forms.CheckBox();
			this.cmdOK = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdHelp = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// lblReports
			resources.ApplyResources(this.lblReports, "lblReports");
			this.lblReports.Name = "lblReports";
			// lstReports
			resources.ApplyResources(this.lstReports, "lstReports");
			this.lstReports.Name = "lstReports";
			this.lstReports.SelectedIndexChanged += new System.EventHandler(this.lstReports_SelectedIndexChanged);
			this.lstReports.DoubleClick += new System.EventHandler(this.cmdOK_Click);
			// lblDescription
			resources.ApplyResources(this.lblDescription, "lblDescription");
			this.lblDescription.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblDescription.Name = "lblDescription";
			// chkShowAtStart
			resources.ApplyResources(this.chkShowAtStart, "chkShowAtStart");
			this.chkShowAtStart.Name = "chkShowAtStart";
			// cmdOK
			resources.ApplyResources(this.cmdOK, "cmdOK");
			this.cmdOK.Name = "cmdOK";
			this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
			// cmdCancel
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.cmdCancel, "cmdCancel");
			this.cmdCancel.Name = "cmdCancel";
			// cmdHelp
			resources.ApplyResources(this.cmdHelp, "cmdHelp");
			this.cmdHelp.Name = "cmdHelp";
			this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
			// SelectReportForm
			this.AcceptButton = this.cmdOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cmdCancel;
			this.Controls.Add(this.lblReports);
			this.Controls.Add(this.lstReports);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.chkShowAtStart);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdHelp);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SelectReportForm";
			this.ShowInTaskbar = false;
			this.ResumeLayout(false);
		}
		#endregion

		public void AddReport(string strFilePath, string strTitle, string strDescription)
		{
			lstReports.Items.Add(new ReportEntry { FilePath = strFilePath, Title = strTitle, Description = strDescription });
			// Only the first report added becomes selected, which fills the description; later
			// additions keep the current selection.
			if (lstReports.SelectedIndex < 0)
			{
				lstReports.SelectedIndex = 0;
			}
		}

		/// <summary>The file of the selected report; setting it selects the report of that file.</summary>
		public string SelectedReport
		{
			get
			{
				ReportEntry oEntry = lstReports.SelectedItem as ReportEntry;
				// Returns an empty string when nothing is selected.
				return oEntry == null ? string.Empty : oEntry.FilePath;
			}
			set
			{
				// Matching ignores case; when several entries match, the last one stays selected,
				// and when none match, the selection is unchanged.
				for (int i = 0; i < lstReports.Items.Count; i++)
				{
					if (string.Equals(((ReportEntry)lstReports.Items[i]).FilePath, value, StringComparison.OrdinalIgnoreCase))
					{
						lstReports.SelectedIndex = i;
					}
				}
			}
		}

		public bool ShowSelectFormAtAppStart
		{
			get { return chkShowAtStart.Checked; }
			set { chkShowAtStart.Checked = value; }
		}

		private void lstReports_SelectedIndexChanged(object sender, EventArgs e)
		{
			ReportEntry oEntry = lstReports.SelectedItem as ReportEntry;
			lblDescription.Text = oEntry == null ? string.Empty : oEntry.Description;
			// OK is disabled while nothing is selected.
			cmdOK.Enabled = oEntry != null;
		}

		private void cmdOK_Click(object sender, EventArgs e)
		{
			// Needed because a double click on an empty part of the list also reaches this
			// handler.
			if (lstReports.SelectedItem != null)
			{
				DialogResult = DialogResult.OK;
				Close();
			}
		}

		private void cmdHelp_Click(object sender, EventArgs e)
		{
			ShowHelp();
		}
	}
}
