/*
 * Confirmation dialog for removing statistics: the user chooses either all of them or only those
 * up to a chosen day, and the caller reads DeleteAll and DeleteThrough after the form closes with
 * OK. The constructor presets the date picker, and the radio buttons enable or disable it. The
 * Delete button closes the form only after the user confirms a follow-up question.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.AscentCapture.ReportViewer;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for DeleteStatsForm.
	/// </summary>
	public class DeleteStatsForm : HelpForm
	{
		private System.Windows.Forms.Button cmdDelete;
		private System.Windows.Forms.Button cmdHelp;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.RadioButton optThrough;
		private System.Windows.Forms.RadioButton optAll;
		private System.Windows.Forms.DateTimePicker ctlDeleteThru;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public DeleteStatsForm() : base((int)ReportViewerRes.HelpIDs.DeleteStatsForm)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            // The day before the first of the current month is the last day of the previous month.
            // Any day in March gives the last day of February, so by default the current month's
            // data is kept.
            DateTime dtMax = new DateTime(System.DateTime.Today.Year, System.DateTime.Today.Month, 1);
            dtMax = dtMax.AddDays(-1);

            ctlDeleteThru.Value = dtMax;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (ctlDeleteThru != null)
                {
                    ctlDeleteThru.Dispose();
                    ctlDeleteThru = null;
                }

                if (components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DeleteStatsForm));
			this.cmdDelete = new System.Windows.Forms.Button();
			this.cmdHelp = new System.Windows.Forms.Button();
			this.ctlDeleteThru = new System.Windows.Forms.DateTimePicker();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.optThrough = new System.Windows.Forms.RadioButton();
			this.optAll = new System.Windows.Forms.RadioButton();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// cmdDelete
			// 
			resources.ApplyResources(this.cmdDelete, "cmdDelete");
			this.cmdDelete.Name = "cmdDelete";
			this.cmdDelete.Click += new System.EventHandler(this.cmdDelete_Click);
			// 
			// cmdHelp
			// 
			resources.ApplyResources(this.cmdHelp, "cmdHelp");
			this.cmdHelp.Name = "cmdHelp";
			this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
			// 
			// ctlDeleteThru
			// 
			resources.ApplyResources(this.ctlDeleteThru, "ctlDeleteThru");
			this.ctlDeleteThru.MaxDate = new System.DateTime(2999, 12, 31, 0, 0, 0, 0);
			this.ctlDeleteThru.MinDate = new System.DateTime(2000, 1, 1, 0, 0, 0, 0);
			this.ctlDeleteThru.Name = "ctlDeleteThru";
			this.ctlDeleteThru.Value = new System.DateTime(2000, 12, 31, 0, 0, 0, 0);
			// 
			// cmdCancel
			// 
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.cmdCancel, "cmdCancel");
			this.cmdCancel.Name = "cmdCancel";
			// 
			// groupBox1
			// 
			resources.ApplyResources(this.groupBox1, "groupBox1");
			this.groupBox1.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.groupBox1.Controls.Add(this.label2);
			this.groupBox1.Controls.Add(this.label1);
			this.groupBox1.Controls.Add(this.optThrough);
			this.groupBox1.Controls.Add(this.optAll);
			this.groupBox1.Controls.Add(this.ctlDeleteThru);
			this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.TabStop = false;
			// 
			// label2
			// 
			this.label2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// label1
			// 
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// optThrough
			// 
			this.optThrough.Checked = true;
			resources.ApplyResources(this.optThrough, "optThrough");
			this.optThrough.Name = "optThrough";
			this.optThrough.TabStop = true;
			this.optThrough.CheckedChanged += new System.EventHandler(this.optThrough_CheckedChanged);
			// 
			// optAll
			// 
			resources.ApplyResources(this.optAll, "optAll");
			this.optAll.Name = "optAll";
			this.optAll.CheckedChanged += new System.EventHandler(this.optThrough_CheckedChanged);
			// 
			// DeleteStatsForm
			// 
			this.AcceptButton = this.cmdDelete;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cmdCancel;
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdHelp);
			this.Controls.Add(this.cmdDelete);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DeleteStatsForm";
			this.ShowInTaskbar = false;
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Both radio buttons use this handler, so either change re-evaluates it. The picker can be
		/// used only while the "through" option is checked.
		/// </summary>
		private void optThrough_CheckedChanged(object sender, System.EventArgs e)
		{
			ctlDeleteThru.Enabled = this.optThrough.Checked;		
		}

		private void cmdHelp_Click(object sender, System.EventArgs e)
		{
			ShowHelp();		
		}

		private void cmdDelete_Click(object sender, System.EventArgs e)
		{
			DialogResult res = DialogResult.No;
			if (DeleteAll)
			{
				res = ReportViewerRes.ShowConfirmDeleteQuestion();
			}
			else
			{
				// The question receives the end-of-day value from DeleteThrough, not the raw
				// picker value.
				res = ReportViewerRes.ShowConfirmDeleteThroughQuestion(DeleteThrough);
			}
			// Any answer other than Yes leaves the dialog open with no result set, so the user can
			// change the choice or cancel.
			if (DialogResult.Yes == res)
			{
				DialogResult = System.Windows.Forms.DialogResult.OK;
				Close();
			}
		}

		public bool DeleteAll
		{
			get	{ return optAll.Checked; }
		}

		public DateTime DeleteThrough
		{
			get
			{
				DateTime dtThrough = ctlDeleteThru.Value;
				//
				// Move the date to midnight the next day
				//
				dtThrough = dtThrough.Date;
				// A picker value of 10:30 on the 5th becomes midnight on the 6th here, then
				// 23:59:59.999 on the 5th after the next step. That is an inclusive bound for
				// anything stamped that day.
				dtThrough = dtThrough.AddDays(1);
				//
				// Now back off by one millisecond to end of target day
				//
				dtThrough = dtThrough.AddMilliseconds(-1);
				return dtThrough;
			}
		}
	}
}
