/*
 * Dialog for picking a report's date range, either as a preset from a list or by editing separate
 * start and end date and time pickers. The constructor fills the list from
 * DateRangeItem.PossibleValues and loads the pickers from the entry whose text matches the passed
 * item. Choosing a non-custom preset rewrites all four pickers, and a picker edit that moves
 * either bound off the preset switches the list to the custom entry. Callers read StartDateTime,
 * EndDateTime and DateRangeType after OK, which closes the dialog only when start is before end.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for ReportParametersForm.
	/// </summary>
	internal class ReportParametersForm : HelpForm
	{
		private System.Windows.Forms.Button cmdOK;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.Button cmdHelp;
		private System.Windows.Forms.GroupBox ctlDateTitle;
		private System.Windows.Forms.Label lblStartDate;
		private System.Windows.Forms.Label lblEndDate;
		private System.Windows.Forms.Label lblEndTime;
		private System.Windows.Forms.Label lblStartTime;
		private System.Windows.Forms.DateTimePicker ctlStartDate;
		private System.Windows.Forms.DateTimePicker ctlEndDate;
		private System.Windows.Forms.DateTimePicker ctlEndTime;
		private System.Windows.Forms.DateTimePicker ctlStartTime;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ComboBox cboDateRange;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#region Initiation/Cleanup
		public ReportParametersForm(string strReportTitle, string strDateRangeTitle, DateRangeItem oSelected) : base((int)ReportViewerRes.HelpIDs.ParametersForm)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Appends the report title to the caption applied from resources.
			this.Text += strReportTitle;
			ctlDateTitle.Text = strDateRangeTitle;
		    ctlDateTitle.AccessibleName = strDateRangeTitle;

            // Overrides the Time format set in InitializeComponent with the current culture's
            // short time pattern; the end picker copies it.
            ctlStartTime.Format = DateTimePickerFormat.Custom;
			ctlStartTime.CustomFormat = DateTimeFormatInfo.CurrentInfo.ShortTimePattern;

            ctlEndTime.Format = ctlStartTime.Format;
			ctlEndTime.CustomFormat = ctlStartTime.CustomFormat;
            
            ctlStartDate.MaxDate = DateRangeItem.MaxDate;
            ctlStartDate.MinDate = DateRangeItem.MinDate;

            ctlEndDate.MaxDate = DateRangeItem.MaxDate;
            ctlEndDate.MinDate = DateRangeItem.MinDate;

            // The time pickers get the same bounds, since their date part only carries the time of
            // day.
            ctlStartTime.MaxDate = DateRangeItem.MaxDate;
            ctlStartTime.MinDate = DateRangeItem.MinDate;

            ctlEndTime.MaxDate = DateRangeItem.MaxDate;
            ctlEndTime.MinDate = DateRangeItem.MinDate;

            cboDateRange.Items.Clear();
			foreach (object item in DateRangeItem.PossibleValues)
			{
				cboDateRange.Items.Add (item);
				// Matches by display text, not by reference; setting SelectedIndex raises
				// SelectedIndexChanged before the pickers are loaded below.
				if (oSelected.ToString().CompareTo(item.ToString()) == 0)
				{
                    cboDateRange.SelectedIndex = cboDateRange.Items.Count - 1;
                    ctlStartDate.Value = oSelected.Start.Date;
					// Keeps the picker's own date and replaces only the time, e.g. 2005-01-01
					// 00:00 with a start of 08:30 becomes 2005-01-01 08:30.
					ctlStartTime.Value = ctlStartTime.Value.Date + oSelected.Start.TimeOfDay;
					ctlEndDate.Value = oSelected.End.Date;
                    ctlEndTime.Value = ctlEndTime.Value.Date + oSelected.End.TimeOfDay;
				}
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The four pickers are disposed and nulled before the designer container; the base
			// class handles the rest.
			if( disposing )
			{
				if (ctlStartDate != null)
				{
					this.ctlStartDate.Dispose();
					this.ctlStartDate = null;
				}
				if (ctlEndDate != null)
				{
					this.ctlEndDate.Dispose();
					this.ctlEndDate = null;
				}
				if (ctlEndTime != null)
				{
					this.ctlEndTime.Dispose();
					this.ctlEndTime = null;
				}
				if (ctlStartTime != null)
				{
					this.ctlStartTime.Dispose();
					this.ctlStartTime = null;
				}

				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportParametersForm));
            this.ctlStartDate = new System.Windows.Forms.DateTimePicker();
            this.ctlEndDate = new System.Windows.Forms.DateTimePicker();
            this.lblStartDate = new System.Windows.Forms.Label();
            this.lblEndDate = new System.Windows.Forms.Label();
            this.cmdOK = new System.Windows.Forms.Button();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.cmdHelp = new System.Windows.Forms.Button();
            this.ctlDateTitle = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.cboDateRange = new System.Windows.Forms.ComboBox();
            this.lblEndTime = new System.Windows.Forms.Label();
            this.lblStartTime = new System.Windows.Forms.Label();
            this.ctlEndTime = new System.Windows.Forms.DateTimePicker();
            this.ctlStartTime = new System.Windows.Forms.DateTimePicker();
            this.ctlDateTitle.SuspendLayout();
            this.SuspendLayout();
            // 
            // ctlStartDate
            // 
            resources.ApplyResources(this.ctlStartDate, "ctlStartDate");
            this.ctlStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.ctlStartDate.Name = "ctlStartDate";
            this.ctlStartDate.Value = new System.DateTime(2005, 1, 1, 0, 0, 0, 0);
            this.ctlStartDate.ValueChanged += new System.EventHandler(this.ctlDateTime_ValueChanged);
            // 
            // ctlEndDate
            // 
            resources.ApplyResources(this.ctlEndDate, "ctlEndDate");
            this.ctlEndDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.ctlEndDate.Name = "ctlEndDate";
            this.ctlEndDate.ValueChanged += new System.EventHandler(this.ctlDateTime_ValueChanged);
            // 
            // lblStartDate
            // 
            this.lblStartDate.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblStartDate, "lblStartDate");
            this.lblStartDate.Name = "lblStartDate";
            // 
            // lblEndDate
            // 
            this.lblEndDate.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblEndDate, "lblEndDate");
            this.lblEndDate.Name = "lblEndDate";
            // 
            // cmdOK
            // 
            resources.ApplyResources(this.cmdOK, "cmdOK");
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
            // 
            // cmdCancel
            // 
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.cmdCancel, "cmdCancel");
            this.cmdCancel.Name = "cmdCancel";
            // 
            // cmdHelp
            // 
            resources.ApplyResources(this.cmdHelp, "cmdHelp");
            this.cmdHelp.Name = "cmdHelp";
            this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
            // 
            // ctlDateTitle
            // 
            this.ctlDateTitle.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this.ctlDateTitle.Controls.Add(this.label1);
            this.ctlDateTitle.Controls.Add(this.cboDateRange);
            this.ctlDateTitle.Controls.Add(this.lblEndTime);
            this.ctlDateTitle.Controls.Add(this.lblStartTime);
            this.ctlDateTitle.Controls.Add(this.ctlEndTime);
            this.ctlDateTitle.Controls.Add(this.ctlStartTime);
            this.ctlDateTitle.Controls.Add(this.lblStartDate);
            this.ctlDateTitle.Controls.Add(this.ctlStartDate);
            this.ctlDateTitle.Controls.Add(this.lblEndDate);
            this.ctlDateTitle.Controls.Add(this.ctlEndDate);
            this.ctlDateTitle.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.ctlDateTitle, "ctlDateTitle");
            this.ctlDateTitle.Name = "ctlDateTitle";
            this.ctlDateTitle.TabStop = false;
            // 
            // label1
            // 
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // cboDateRange
            // 
            resources.ApplyResources(this.cboDateRange, "cboDateRange");
            this.cboDateRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDateRange.Name = "cboDateRange";
            this.cboDateRange.SelectedIndexChanged += new System.EventHandler(this.cboDateRange_SelectedIndexChanged);
            // 
            // lblEndTime
            // 
            this.lblEndTime.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblEndTime, "lblEndTime");
            this.lblEndTime.Name = "lblEndTime";
            // 
            // lblStartTime
            // 
            this.lblStartTime.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblStartTime, "lblStartTime");
            this.lblStartTime.Name = "lblStartTime";
            // 
            // ctlEndTime
            // 
            resources.ApplyResources(this.ctlEndTime, "ctlEndTime");
            this.ctlEndTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.ctlEndTime.Name = "ctlEndTime";
            this.ctlEndTime.ShowUpDown = true;
            this.ctlEndTime.ValueChanged += new System.EventHandler(this.ctlDateTime_ValueChanged);
            // 
            // ctlStartTime
            // 
            resources.ApplyResources(this.ctlStartTime, "ctlStartTime");
            this.ctlStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.ctlStartTime.Name = "ctlStartTime";
            this.ctlStartTime.ShowUpDown = true;
            this.ctlStartTime.Value = new System.DateTime(2005, 1, 1, 0, 0, 0, 0);
            this.ctlStartTime.ValueChanged += new System.EventHandler(this.ctlDateTime_ValueChanged);
            // 
            // ReportParametersForm
            // 
            this.AcceptButton = this.cmdOK;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.cmdCancel;
            this.Controls.Add(this.ctlDateTitle);
            this.Controls.Add(this.cmdHelp);
            this.Controls.Add(this.cmdCancel);
            this.Controls.Add(this.cmdOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ReportParametersForm";
            this.ShowInTaskbar = false;
            this.ctlDateTitle.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion
		#endregion

		#region Implementation
		public DateTime StartDateTime
		{
			get
			{
                // Date from the date picker plus time of day from the time picker, e.g. 3 March
                // and a time picker reading 1 January 14:00 give 3 March 14:00.
                return ctlStartDate.Value.Date + ctlStartTime.Value.TimeOfDay;
			}
		}

		public DateTime EndDateTime
		{
			get
			{
                return ctlEndDate.Value.Date + ctlEndTime.Value.TimeOfDay;
			}
		}

		public DateRangeItem.DateRangeEnum DateRangeType
		{
			get
			{
				DateRangeItem item = cboDateRange.SelectedItem as DateRangeItem;
				if (item != null)
				{
					return item.Type;
				}
				// Used when nothing is selected or the selection is not a DateRangeItem.
				return DateRangeItem.Default;
			}
		}

		private void cmdOK_Click(object sender, EventArgs e)
		{
			// Equal start and end also count as invalid, and the dialog stays open with the error
			// shown.
			if (StartDateTime >= EndDateTime)
			{
				ReportViewerRes.ShowDateRangeInvalidError();
			}
			else
			{
				DialogResult = DialogResult.OK;
				Close();
			}
		}

		private void cmdHelp_Click(object sender, EventArgs e)
		{
			ShowHelp();
		}

		private void cboDateRange_SelectedIndexChanged(object sender, EventArgs e)
		{

			DateRangeItem item = cboDateRange.SelectedItem as DateRangeItem;
			if (item != null)
			{
				cboDateRange.BeginUpdate();
				try
				{
					// The custom entry leaves the pickers as the user set them.
					if (item.Type != DateRangeItem.DateRangeEnum.CustomDate)
					{
						// Time pickers are anchored to their MinDate's date, so only the time of
						// day varies.
						ctlStartTime.Value = ctlStartTime.MinDate.Date + item.Start.TimeOfDay;
						ctlEndTime.Value = ctlEndTime.MinDate.Date + item.End.TimeOfDay;
						ctlStartDate.Value = item.Start.Date;
						ctlEndDate.Value = item.End.Date;
					}
					cboDateRange.SelectedItem = item;
				}
				finally
				{
					cboDateRange.EndUpdate();
				}
			}
		}

		private void ctlDateTime_ValueChanged(object sender, EventArgs e)
		{
			DateRangeItem item = cboDateRange.SelectedItem as DateRangeItem;
			if (item != null)
			{
				if (item.Type != DateRangeItem.DateRangeEnum.CustomDate)
				{
					// Setting SelectedItem to the custom entry raises SelectedIndexChanged, which
					// then leaves the pickers untouched; with several custom entries the loop ends
					// on the last one.
					if (StartDateTime != item.Start || EndDateTime != item.End)
					{
						foreach (object obj in cboDateRange.Items)
						{
							DateRangeItem oItem = obj as DateRangeItem;
							if (oItem != null)
							{
								if (oItem.Type == DateRangeItem.DateRangeEnum.CustomDate)
								{
									cboDateRange.SelectedItem = oItem;
								}
							}
						}
					}
				}
			}
		}
		#endregion
	}
}
