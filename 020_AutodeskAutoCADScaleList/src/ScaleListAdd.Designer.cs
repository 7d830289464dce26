using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Internal;
using Autodesk.Windows.Forms;

using Application = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.ScaleList
{
	public class ScaleListAdd : Form
	{
		public static int scaleCountDeleted;

		private System.Windows.Forms.Button okButton;
		private System.Windows.Forms.Label equalsLabel;
		private System.Windows.Forms.Button AddCancelButton;
		private string mbox1;
		private string mbox3;
		private int mMeasurement;
		public string outString;
		public double outNum;
		public double outDenom;
		private System.Windows.Forms.TextBox PaperUnitsTextBox;
		private System.Windows.Forms.TextBox DrawingUnitsTextBox;
		private System.Windows.Forms.GroupBox ScaleNameGroup;
		private System.Windows.Forms.GroupBox ScalePropertiesGroup;
		private System.Windows.Forms.Label DrawingLabel;
		private System.Windows.Forms.Label PaperLabel;
		private System.Windows.Forms.Label NameLabel;
		private System.Windows.Forms.ComboBox ScaleNameComboBox;
		private System.Windows.Forms.Button Help;
		private System.ComponentModel.Container components;

		public ScaleListAdd( List<string> xrefScales, int measurement)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			System.Resources.ResourceManager resourceManager = new System.Resources.ResourceManager( typeof( Autodesk.AutoCAD.ScaleList.ScaleListStrings ) );
			mbox1 = resourceManager.GetString( "$this.mbox1" );
			mbox3 = resourceManager.GetString( "$this.mbox3" );
			mMeasurement = measurement;

			// Populate the combobox by adding the missing scales
			AddDeletedScalesToComboBox();

			outString = "";
			outNum = 0.0;
			outDenom = 0.0;

			// Fill in the xrefScale list
			if (xrefScales.Count > 0)
			{
				xrefScaleList = xrefScales; 
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Applies new scaling factors to the form controls.
		/// </summary>
		/// <param name="factor">SizeF structure with new scaling factors.</param>
		/// <param name="specified">BoundsSpecified enumeration value.</param>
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ScaleListAdd));
            this.PaperUnitsTextBox = new System.Windows.Forms.TextBox();
            this.DrawingUnitsTextBox = new System.Windows.Forms.TextBox();
            this.ScaleNameGroup = new System.Windows.Forms.GroupBox();
            this.ScaleNameComboBox = new System.Windows.Forms.ComboBox();
            this.NameLabel = new System.Windows.Forms.Label();
            this.ScalePropertiesGroup = new System.Windows.Forms.GroupBox();
            this.equalsLabel = new System.Windows.Forms.Label();
            this.DrawingLabel = new System.Windows.Forms.Label();
            this.PaperLabel = new System.Windows.Forms.Label();
            this.Help = new System.Windows.Forms.Button();
            this.AddCancelButton = new System.Windows.Forms.Button();
            this.okButton = new System.Windows.Forms.Button();
            this.ScaleNameGroup.SuspendLayout();
            this.ScalePropertiesGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // PaperUnitsTextBox
            // 
            resources.ApplyResources(this.PaperUnitsTextBox, "PaperUnitsTextBox");
            this.PaperUnitsTextBox.Name = "PaperUnitsTextBox";
            this.PaperUnitsTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // DrawingUnitsTextBox
            // 
            resources.ApplyResources(this.DrawingUnitsTextBox, "DrawingUnitsTextBox");
            this.DrawingUnitsTextBox.Name = "DrawingUnitsTextBox";
            this.DrawingUnitsTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // ScaleNameGroup
            // 
            this.ScaleNameGroup.Controls.Add(this.ScaleNameComboBox);
            this.ScaleNameGroup.Controls.Add(this.NameLabel);
            this.ScaleNameGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.ScaleNameGroup, "ScaleNameGroup");
            this.ScaleNameGroup.Name = "ScaleNameGroup";
            this.ScaleNameGroup.TabStop = false;
            // 
            // ScaleNameComboBox
            // 
            resources.ApplyResources(this.ScaleNameComboBox, "ScaleNameComboBox");
            this.ScaleNameComboBox.Name = "ScaleNameComboBox";
            this.ScaleNameComboBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.ScaleNameComboBox.SelectedIndexChanged += new System.EventHandler(this.OnSelectedIndexChanged);
            // 
            // NameLabel
            // 
            this.NameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.NameLabel, "NameLabel");
            this.NameLabel.Name = "NameLabel";
            // 
            // ScalePropertiesGroup
            // 
            this.ScalePropertiesGroup.Controls.Add(this.equalsLabel);
            this.ScalePropertiesGroup.Controls.Add(this.DrawingLabel);
            this.ScalePropertiesGroup.Controls.Add(this.PaperLabel);
            this.ScalePropertiesGroup.Controls.Add(this.DrawingUnitsTextBox);
            this.ScalePropertiesGroup.Controls.Add(this.PaperUnitsTextBox);
            this.ScalePropertiesGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.ScalePropertiesGroup, "ScalePropertiesGroup");
            this.ScalePropertiesGroup.Name = "ScalePropertiesGroup";
            this.ScalePropertiesGroup.TabStop = false;
            // 
            // equalsLabel
            // 
            this.equalsLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.equalsLabel, "equalsLabel");
            this.equalsLabel.Name = "equalsLabel";
            // 
            // DrawingLabel
            // 
            this.DrawingLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.DrawingLabel, "DrawingLabel");
            this.DrawingLabel.Name = "DrawingLabel";
            // 
            // PaperLabel
            // 
            this.PaperLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.PaperLabel, "PaperLabel");
            this.PaperLabel.Name = "PaperLabel";
            // 
            // Help
            // 
            resources.ApplyResources(this.Help, "Help");
            this.Help.Name = "Help";
            this.Help.Click += new System.EventHandler(this.OnHelp);
            this.Help.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // AddCancelButton
            // 
            resources.ApplyResources(this.AddCancelButton, "AddCancelButton");
            this.AddCancelButton.Name = "AddCancelButton";
            this.AddCancelButton.Click += new System.EventHandler(this.cancelClick);
            this.AddCancelButton.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // okButton
            // 
            resources.ApplyResources(this.okButton, "okButton");
            this.okButton.Name = "okButton";
            this.okButton.Click += new System.EventHandler(this.ok_click);
            this.okButton.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // ScaleListAdd
            // 
            this.AcceptButton = this.okButton;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.AddCancelButton);
            this.Controls.Add(this.Help);
            this.Controls.Add(this.ScaleNameGroup);
            this.Controls.Add(this.ScalePropertiesGroup);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ScaleListAdd";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.ScaleNameGroup.ResumeLayout(false);
            this.ScalePropertiesGroup.ResumeLayout(false);
            this.ScalePropertiesGroup.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion

	    private void OnSelectedIndexChanged(object sender, System.EventArgs e)
		{
            int index = ScaleNameComboBox.SelectedIndex;
            PaperUnitsTextBox.Text = mScaleNumDeletedList[index].ToString(System.Globalization.CultureInfo.InvariantCulture);
            DrawingUnitsTextBox.Text = mScaleDenomDeletedList[index].ToString(System.Globalization.CultureInfo.InvariantCulture);
		}

		private void AddDeletedScalesToComboBox()
		{
            scaleCountDeleted = 0;
            List<string> lstrScaleList = new List<string>();
            List<double> lScaleNumList = new List<double>();
            List<double> lScaleDenomList = new List<double>();

            int scaleCount;
            int[] ssize = new int[1];
			ScaleListHelpers.getDefaultScaleList(true, mMeasurement, lstrScaleList, lScaleNumList, lScaleDenomList, ssize);
            scaleCount = ssize[0];
            for (int i = 0; i < scaleCount; i++)
            {
                int j = 0;                
                for (j = 0; j < ScaleListForm.scaleCount; j++)
                {
                    // Scale name already in the list
                    if (lstrScaleList[i].Equals(ScaleListForm.mScaleStrList[j]))
                    {
                        break;
                    }
                }
                if (j == ScaleListForm.scaleCount)
                {
                    mScaleStrDeletedList.Insert(scaleCountDeleted, lstrScaleList[i]);
                    mScaleNumDeletedList.Insert(scaleCountDeleted, lScaleNumList[i]);
                    mScaleDenomDeletedList.Insert(scaleCountDeleted, lScaleDenomList[i]);
                    scaleCountDeleted++;
                }
            }
            for (int i = 0; i < scaleCountDeleted; i++)
            {
                ScaleNameComboBox.Items.Add(mScaleStrDeletedList[i]);
            }
		}

		private void ok_click(object sender, System.EventArgs e)
		{
            outString = ScaleNameComboBox.Text.Trim();

			DBText dt = new DBText();
			dt.TextString = outString;
			outString= dt.TextString; 
			if (outString.Length < 1)
			{
				MessageBox.Show(mbox1, HostApplicationServices.Current.Product);
				ScaleNameComboBox.Focus();
				return;
			}

            // Check for xref scales, names must not match
            if (xrefScaleList.Count > 0)
            {
                for (int i = 0; i < xrefScaleList.Count; i++)
                {
                    if (String.Compare(xrefScaleList[i], outString, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        MessageBox.Show(
                            ResourceUtil.FormatByLocale(typeof(ScaleListStrings), "IDS_XREF_SCALE_MSG",
                                                new object[] {outString}), HostApplicationServices.Current.Product,
                                                MessageBoxButtons.OK, MessageBoxIcon.Information);
                        ScaleNameComboBox.Focus();
                        ScaleNameComboBox.Select(0, 99);
                        return;
                    }
                }
            }

			outNum = outDenom  = -1.0;
			for (DistanceUnitFormat unitFormat = DistanceUnitFormat.Scientific; unitFormat <= DistanceUnitFormat.Fractional; unitFormat++)
			{
				try
				{
					outNum = Converter.StringToDistance(PaperUnitsTextBox.Text, unitFormat);
				}
				catch (System.Exception)
				{ }
				if (outNum > 0.0) 
					break;
			}

			for (DistanceUnitFormat unitFormat = DistanceUnitFormat.Scientific; unitFormat <= DistanceUnitFormat.Fractional; unitFormat++)
			{
				try
				{
					outDenom = Converter.StringToDistance(DrawingUnitsTextBox.Text, unitFormat);
				}
				catch (System.Exception)
				{ }
				if (outDenom > 0.0) break;
			}

			if (outNum <= 0.0 || outDenom <= 0.0 || ScaleListForm.fuzzyZero(outNum) || ScaleListForm.fuzzyZero(outDenom))
			{
				MessageBox.Show(mbox3, HostApplicationServices.Current.Product);
				PaperUnitsTextBox.Focus();
				return;
			}

			if (ScaleListForm.IsReferencedScale(outString, outNum, outDenom))
			{
				MessageBox.Show(
					ResourceUtil.FormatByLocale(typeof(ScaleListStrings), "IDS_REFERENCED_SCALE_MSG",
									 new object[] {outString}), HostApplicationServices.Current.Product,
									 MessageBoxButtons.OK, MessageBoxIcon.Information);
				ScaleNameComboBox.Focus();
				ScaleNameComboBox.Select(0, 99);
				return;
			}

			if (ScaleListForm.IsExistingScale(outString, outNum, outDenom))
			{
				if (
					MessageBox.Show(
						ResourceUtil.FormatByLocale(typeof(ScaleListStrings), "$this.mbox2",
										   new object[] {outString}), HostApplicationServices.Current.Product,
										   MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				{
					ScaleNameComboBox.Focus();
					ScaleNameComboBox.Select(0, 99);
					return;
				}
			}

			Close();
		}

		private void cancelClick(object sender, System.EventArgs e)
		{
			outString = "";
			outNum = 0.0;
			outDenom = 0.0;
			Close();
		}

		private void OnKeyDown( object sender, System.Windows.Forms.KeyEventArgs e )
		{
			switch (e.KeyCode)
			{
			case Keys.Escape:
				cancelClick(sender, e);
				break;
			case Keys.F1:
				OnHelp(sender, e);
				break;
			}
		}

		private void OnHelp(object sender, System.EventArgs e)
		{
			Application.InvokeHelp(null, "AddScaleDialog");
		}

        public static List<string> mScaleStrDeletedList = new List<string>();
        public static List<double> mScaleNumDeletedList = new List<double>();
        public static List<double> mScaleDenomDeletedList = new List<double>();
        private List<string> xrefScaleList = new List<string>();
    }
}
