using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows.Forms;

using Application = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.ScaleList
{
    public class ObjectScaleListAddForm : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox ScaleListAddGroupBox;
        private System.Windows.Forms.ListBox AddObjectScalesListBox;
        private System.Windows.Forms.Button OK;
        private System.Windows.Forms.Button Cancel;
        private System.Windows.Forms.Button Help;

        public List<string> selectedScales = new List<string>();

        public ObjectScaleListAddForm(List<string> scales)
        {
            InitializeComponent();
            if (scales.Count > 0)
            {
                foreach (string s in scales)
                {
                    AddObjectScalesListBox.Items.Add(s);
                }
            }
        }

        // Clean up any resources being used.
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Applies new scaling factors to the form controls.
        protected override void ScaleControl(System.Drawing.SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            this.OnScaleControl(factor);
        }
        
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ObjectScaleListAddForm));
            this.ScaleListAddGroupBox = new System.Windows.Forms.GroupBox();
            this.AddObjectScalesListBox = new System.Windows.Forms.ListBox();
            this.OK = new System.Windows.Forms.Button();
            this.Cancel = new System.Windows.Forms.Button();
            this.Help = new System.Windows.Forms.Button();
            this.ScaleListAddGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // ScaleListAddGroupBox
            // 
            this.ScaleListAddGroupBox.Controls.Add(this.AddObjectScalesListBox);
            resources.ApplyResources(this.ScaleListAddGroupBox, "ScaleListAddGroupBox");
            this.ScaleListAddGroupBox.Name = "ScaleListAddGroupBox";
            this.ScaleListAddGroupBox.TabStop = false;
            // 
            // AddObjectScalesListBox
            // 
            this.AddObjectScalesListBox.FormattingEnabled = true;
            resources.ApplyResources(this.AddObjectScalesListBox, "AddObjectScalesListBox");
            this.AddObjectScalesListBox.Name = "AddObjectScalesListBox";
            this.AddObjectScalesListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.AddObjectScalesListBox.SelectedIndexChanged += new System.EventHandler(this.ObjectScalesListBox_SelectedIndexChanged);
            // 
            // OK
            // 
            this.OK.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.OK, "OK");
            this.OK.Name = "OK";
            this.OK.UseVisualStyleBackColor = true;
            this.OK.Click += new System.EventHandler(this.okButton_Click);
            // 
            // Cancel
            // 
            this.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.Cancel, "Cancel");
            this.Cancel.Name = "Cancel";
            this.Cancel.UseVisualStyleBackColor = true;
            this.Cancel.Click += new System.EventHandler(this.cancelButton_Click);
            // 
            // Help
            // 
            resources.ApplyResources(this.Help, "Help");
            this.Help.Name = "Help";
            this.Help.UseVisualStyleBackColor = true;
            this.Help.Click += new System.EventHandler(this.helpButton_Click);
            // 
            // ObjectScaleListAddForm
            // 
            this.AcceptButton = this.OK;
            this.CancelButton = this.Cancel;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.Help);
            this.Controls.Add(this.Cancel);
            this.Controls.Add(this.OK);
            this.Controls.Add(this.ScaleListAddGroupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ObjectScaleListAddForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);
            this.Load += new System.EventHandler(this.ObjectScaleListAddDlg_Load);
            this.ScaleListAddGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion
        
		private void ObjectScaleListAddDlg_Load(object sender, EventArgs e)
        {
        }

        private void ObjectScalesListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            selectedScales.Clear();
            foreach (string s in AddObjectScalesListBox.SelectedItems)
            {
                selectedScales.Add(s);
            }
        }

        private void cancelButton_Click(object sender, EventArgs e)
        {
        }

        private void helpButton_Click(object sender, EventArgs e)
        {
            Application.InvokeHelp(null, "AddScalesToObjectDialog");
        }
    }
}
