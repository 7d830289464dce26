/*
 * A modal dialog that asks the user for one whole number, showing a caller-supplied title, label
 * and help topic. The designer sets a range of 1 to 500 and a starting value of 5. Callers can
 * change the range and value through the write-only properties before showing the dialog. OK
 * closes with DialogResult.OK only if the typed text parses and, unless ForceInvalidValue is set,
 * lies in range; Cancel closes through CancelButton.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using Galtarix.AscentCapture.UserInterface;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for SetValueForm.
	/// </summary>
	public class SetValueForm : HelpForm
	{
    /// <summary>
    /// The help ID enum is cast to int for the base help form.
    /// </summary>
    public SetValueForm(String strTitle,
                        String strLabel,
                        ReportViewerRes.HelpIDs eHelp)
       : base( (int) eHelp )
    {
      //
      // Required for Windows Form Designer support
      //
      InitializeComponent();

      // Set after InitializeComponent, which applies resource text to the form and label, so the
      // caller's strings win.
      Text = strTitle;
      lblValue.Text = strLabel;
    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
        if (ctlValue != null)
        {
          ctlValue.Dispose();
          // Nulled so a second Dispose call skips the control.
          ctlValue = null;
        }

        if(components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose( disposing );
    }

    #region Windows Form Designer generated code
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SetValueForm));
      this.lblValue = new System.Windows.Forms.Label();
      this.ctlValue = new Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect();
      this.cmdOK = new System.Windows.Forms.Button();
      this.cmdCancel = new System.Windows.Forms.Button();
      this.cmdHelp = new System.Windows.Forms.Button();
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      ((System.ComponentModel.ISupportInitialize)(this.ctlValue)).BeginInit();
      this.tableLayoutPanel1.SuspendLayout();
      this.SuspendLayout();
      // 
      // lblValue
      // 
      resources.ApplyResources(this.lblValue, "lblValue");
      this.lblValue.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.lblValue.Name = "lblValue";
      // 
      // ctlValue
      // 
      resources.ApplyResources(this.ctlValue, "ctlValue");
      this.ctlValue.Maximum = new decimal(new int[] {
            500,
            0,
            0,
            0});
      this.ctlValue.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.ctlValue.Name = "ctlValue";
      this.ctlValue.NumericOnly = true;
      this.ctlValue.Value = new decimal(new int[] {
            5,
            0,
            0,
            0});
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
      // tableLayoutPanel1
      // 
      resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
      this.tableLayoutPanel1.Controls.Add(this.lblValue, 0, 0);
      this.tableLayoutPanel1.Controls.Add(this.ctlValue, 1, 0);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      // 
      // SetValueForm
      // 
      this.AcceptButton = this.cmdOK;
      resources.ApplyResources(this, "$this");
      this.CancelButton = this.cmdCancel;
      this.Controls.Add(this.tableLayoutPanel1);
      this.Controls.Add(this.cmdHelp);
      this.Controls.Add(this.cmdCancel);
      this.Controls.Add(this.cmdOK);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "SetValueForm";
      this.ShowInTaskbar = false;
      ((System.ComponentModel.ISupportInitialize)(this.ctlValue)).EndInit();
      this.tableLayoutPanel1.ResumeLayout(false);
      this.tableLayoutPanel1.PerformLayout();
      this.ResumeLayout(false);

    }
    #endregion

		/// <summary>
		/// The getter casts the decimal to int, which drops any fraction.
		/// </summary>
		public int Value { get { return (int) ctlValue.Value; } set { ctlValue.Value = value; } }
    public int MinimumValue { set { ctlValue.Minimum = value; } }
    public int MaximumValue { set { ctlValue.Maximum = value; } }
    /// <summary>
    /// Only cmdOK_Click reads this flag.
    /// </summary>
    public bool ForceInvalidValue { set { m_bForceInvalidValue = value; } }

    private void cmdHelp_Click(object sender, System.EventArgs e)
    {
      ShowHelp();
    }

    private void cmdOK_Click(object sender, System.EventArgs e)
    {
      decimal oValue;
      // Parses the visible text rather than Value, so entry the user has typed but not yet
      // committed is checked; for example, "abc" fails, the range error shows, focus returns and
      // the dialog stays open.
      if (!decimal.TryParse(ctlValue.Text, out oValue))
      {
         ReportViewerRes.ShowInvalidValueError(ctlValue.Minimum, ctlValue.Maximum);
         ctlValue.Focus();
         return;
      }
      // When ForceInvalidValue is set, any number that parses is accepted, even outside Minimum
      // and Maximum; Value then gives it clamped to that range, as the zoom needs.
      if (!m_bForceInvalidValue)
      {
         // With the range 1 to 500, typing 600 or 0 is rejected here.
         if (oValue > ctlValue.Maximum || oValue < ctlValue.Minimum)
         {
            ReportViewerRes.ShowInvalidValueError(ctlValue.Minimum, ctlValue.Maximum);
            ctlValue.Focus();
            return;
         }
      }

      DialogResult = DialogResult.OK;
      Close();
    }

    private System.Windows.Forms.Label lblValue;
    private NumericUpDownWithSelect ctlValue;
    private System.Windows.Forms.Button cmdOK;
    private System.Windows.Forms.Button cmdCancel;
    private System.Windows.Forms.Button cmdHelp;
    private System.Boolean m_bForceInvalidValue = false;
    private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;
	}
}
