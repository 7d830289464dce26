/*
 * Dialog for creating a user parameter. The constructor suggests a unique name generated from
 * "user", preselects a value of 1.0 formatted as a distance, lists six parameter types with Real
 * selected, and links each input to a help id. Type entries stay enum values but are shown through
 * localized resource strings. When the form closes with OK, FormClosing calls
 * AcAeNetServices.CreateParameter with name, value, type and the checkbox state. A null id cancels
 * the close so the user can change the input, and ParameterId exposes the created object
 * afterwards.
 */
using System;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Windows.Forms;
using HP = Autodesk.AutoCAD.Internal.Forms.HelpProvider;
using R = Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    public class NewParameterDialog : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox textBox1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox textBox2;
        private System.Windows.Forms.CheckBox checkBox1;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Button button2;
        private System.Windows.Forms.Button button3;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox mTypeComboBox;

        // help IDs
        private static string HIDC_NEWPARAMDIALOG_NAME = "HIDC_NEWPARAMDIALOG_NAME";
        private static string HIDC_NEWPARAMDIALOG_VALUE = "HIDC_NEWPARAMDIALOG_VALUE";
        private static string HIDC_NEWPARAMDIALOG_TYPE = "HIDC_NEWPARAMDIALOG_TYPE";
        private static string HID_NEWPARAMDIALOG_DISPLAYINPROPERTIES = "HID_NEWPARAMDIALOG_DISPLAYINPROPERTIES";

        private ObjectId mParamId;
        private HP mHelpProvider = new HP();

        public NewParameterDialog()
        {
            InitializeComponent();

            this.textBox1.Text = AcAeNetServices.GenerateUniqueVariableName("user");
            this.textBox2.Text = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(1.0);
            // The value text is selected so typing replaces it.
            this.textBox2.SelectAll();
            this.textBox2.Focus();

            //Add all combo box types
            this.mTypeComboBox.Items.Add(AcAeNetServices.UserParameterType.Real);
            this.mTypeComboBox.Items.Add(AcAeNetServices.UserParameterType.Distance);
            this.mTypeComboBox.Items.Add(AcAeNetServices.UserParameterType.Angle);
            this.mTypeComboBox.Items.Add(AcAeNetServices.UserParameterType.Integer);
            this.mTypeComboBox.Items.Add(AcAeNetServices.UserParameterType.YesNo);
            this.mTypeComboBox.Items.Add(AcAeNetServices.UserParameterType.String);

            //initialize to real
            this.mTypeComboBox.SelectedIndex = 0;


            // setup help
            mHelpProvider.HelpTopic = "NewParameterDialog";
            mHelpProvider.Add(textBox1, HIDC_NEWPARAMDIALOG_NAME);
            mHelpProvider.Add(textBox2, HIDC_NEWPARAMDIALOG_VALUE);
            mHelpProvider.Add(checkBox1, HID_NEWPARAMDIALOG_DISPLAYINPROPERTIES);
            mHelpProvider.Add(mTypeComboBox, HIDC_NEWPARAMDIALOG_TYPE);
        }

        /// <summary>
        /// Replaces the shown text with the resource named "UserParameterType." plus the enum name,
        /// e.g. "UserParameterType.Distance". The stored item stays the enum value, so the cast of
        /// SelectedItem in FormClosing still works. Any failure leaves the default text.
        /// </summary>
        private void TypeComboBox_Format(object sender, ListControlConvertEventArgs e)
        {
            //This code lets type selector in the add parameter dialog to be localized
            try
            {
                e.Value = LocalResources.GetString("UserParameterType." + e.Value.ToString());
            }
            catch { };
        }

        private void NewParameterDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Creation happens only on OK; cancelling closes without touching the database.
            if (this.DialogResult == DialogResult.OK)
            {
                this.mParamId = AcAeNetServices.CreateParameter(this.ParameterName, this.ParameterValue, (AcAeNetServices.UserParameterType)this.mTypeComboBox.SelectedItem, this.checkBox1.Checked);
                if (this.mParamId.IsNull)
                {
                    // Keeps the dialog open when creation returned a null id.
                    e.Cancel = true;
                }
            }
        }

        private void mHelpBtn_Click(object sender, EventArgs e)
        {
            this.mHelpProvider.InvokeHelp();
        }

        protected override void ScaleControl(System.Drawing.SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            // After the base scaling, the same factor is passed on to OnScaleControl.
            this.OnScaleControl(factor);
        }

        #region "Auto-generated code - do not modify using the editor"
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NewParameterDialog));
            this.label1 = new System.Windows.Forms.Label();
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.textBox2 = new System.Windows.Forms.TextBox();
            this.checkBox1 = new System.Windows.Forms.CheckBox();
            this.button1 = new System.Windows.Forms.Button();
            this.button2 = new System.Windows.Forms.Button();
            this.button3 = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.mTypeComboBox = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // textBox1
            // 
            resources.ApplyResources(this.textBox1, "textBox1");
            this.textBox1.Name = "textBox1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // textBox2
            // 
            resources.ApplyResources(this.textBox2, "textBox2");
            this.textBox2.Name = "textBox2";
            // 
            // checkBox1
            // 
            resources.ApplyResources(this.checkBox1, "checkBox1");
            this.checkBox1.Checked = true;
            this.checkBox1.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.UseVisualStyleBackColor = true;
            // 
            // button1
            // 
            this.button1.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.button1, "button1");
            this.button1.Name = "button1";
            this.button1.UseVisualStyleBackColor = true;
            // 
            // button2
            // 
            this.button2.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.button2, "button2");
            this.button2.Name = "button2";
            this.button2.UseVisualStyleBackColor = true;
            // 
            // button3
            // 
            resources.ApplyResources(this.button3, "button3");
            this.button3.Name = "button3";
            this.button3.UseVisualStyleBackColor = true;
            this.button3.Click += new System.EventHandler(this.mHelpBtn_Click);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // mTypeComboBox
            // 
            this.mTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mTypeComboBox.FormattingEnabled = true;
            resources.ApplyResources(this.mTypeComboBox, "mTypeComboBox");
            this.mTypeComboBox.Name = "mTypeComboBox";
            this.mTypeComboBox.Format += new System.Windows.Forms.ListControlConvertEventHandler(this.TypeComboBox_Format);
            // 
            // NewParameterDialog
            // 
            this.AcceptButton = this.button1;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.button2;
            this.Controls.Add(this.mTypeComboBox);
            this.Controls.Add(this.button3);
            this.Controls.Add(this.button2);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.checkBox1);
            this.Controls.Add(this.textBox2);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "NewParameterDialog";
            this.ShowInTaskbar = false;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.NewParameterDialog_FormClosing);
            Autodesk.Windows.Forms.FormExtensions.EnableDefaultAutoScale(this, AutoScaleMode.Font, true);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        //
        // Properties

        public string ParameterName
        {
            get { return this.textBox1.Text; }
        }
        public string ParameterValue
        {
            get { return this.textBox2.Text; }
        }
        public ObjectId ParameterId
        {
            // Stays ObjectId.Null unless an OK close created the parameter.
            get { return this.mParamId; }
        }

        /// <summary>
        /// Reports the checkbox that is passed as the last argument of CreateParameter.
        /// </summary>
        public bool ShowInPalatte
        {
            get { return this.checkBox1.Checked; }
        }


    }
}
