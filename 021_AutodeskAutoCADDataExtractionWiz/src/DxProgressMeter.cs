/*
 * Shows extraction progress in a fixed dialog with a bar, a Stop button and three text labels.
 * Clicking Stop or closing the window sets the public canceled flag and shows a "Canceling"
 * status, which callers can read while they advance CurrentValue. SetProgressPara must be called
 * to set the range, owner and position. The form uses manual start placement and centres itself
 * over the owner or the primary screen.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Autodesk.AutoCAD.Windows;
using System.ComponentModel;
using Autodesk.Windows.Forms;
using Autodesk.Internal.Windows;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	public class DxProgressMeter : System.Windows.Forms.Form
	{
		public System.Windows.Forms.ProgressBar DxprogressBar;
		public System.Windows.Forms.Button DxbuttonStop;
		public System.Windows.Forms.Label DxStatusText;
		public System.Windows.Forms.Label DxProgressText;
		public System.Windows.Forms.Label DxFileNameText;
		/// <summary>
		/// Set to true on Stop or close. Nothing in this class resets it.
		/// </summary>
		public bool canceled = false;

		public DxProgressMeter()
        {
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Manual placement makes the Location computed in SetProgressPara take effect.
			StartPosition = System.Windows.Forms.FormStartPosition.Manual;
        }
		/// <summary>
		/// Forwards scaling to ContainerExtensions after the base scaling, for DPI changes.
		/// </summary>
		protected override void ScaleControl(System.Drawing.SizeF factor, System.Windows.Forms.BoundsSpecified specified)
		{
			base.ScaleControl(factor, specified);
			ContainerExtensions.OnScaleControl(this, factor);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DxProgressMeter));
			this.DxprogressBar = new System.Windows.Forms.ProgressBar();
			this.DxbuttonStop = new System.Windows.Forms.Button();
			this.DxStatusText = new System.Windows.Forms.Label();
			this.DxProgressText = new System.Windows.Forms.Label();
			this.DxFileNameText = new System.Windows.Forms.Label();
			this.Icon = Autodesk.AutoCAD.Windows.Visuals.ApplicationIcon;
			this.SuspendLayout();
			// 
			// DxprogressBar
			// 
			resources.ApplyResources(this.DxprogressBar, "DxprogressBar");
			this.DxprogressBar.Name = "DxprogressBar";
			this.DxprogressBar.Step = 1;
			// 
			// DxbuttonStop
			// 
			resources.ApplyResources(this.DxbuttonStop, "DxbuttonStop");
			this.DxbuttonStop.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.DxbuttonStop.Name = "DxbuttonStop";
			this.DxbuttonStop.Click += new System.EventHandler(this.CancelingExtraction);
			// 
			// DxStatusText
			// 
			resources.ApplyResources(this.DxStatusText, "DxStatusText");
			this.DxStatusText.Name = "DxStatusText";
			// 
			// DxProgressText
			// 
			resources.ApplyResources(this.DxProgressText, "DxProgressText");
			this.DxProgressText.Name = "DxProgressText";
			// 
			// DxFileNameText
			// 
			resources.ApplyResources(this.DxFileNameText, "DxFileNameText");
			this.DxFileNameText.Name = "DxFileNameText";
			// 
			// DxProgressMeter
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
			this.DxFileNameText,
			this.DxProgressText,
			this.DxStatusText,
			this.DxbuttonStop,
			this.DxprogressBar});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DxProgressMeter";
			this.ShowInTaskbar = false;
			this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);
			this.Closing += new System.ComponentModel.CancelEventHandler(ProgressDialog_Closing);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		private void CancelingExtraction(object sender, System.EventArgs e)
		{
			// Update forces an immediate repaint, so the new status shows even while a long
			// operation keeps the message loop busy.
			DxStatusText.Text = LocalResources.GetString("Canceling");
			canceled = true;
			Update();
		}
		private void ProgressDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Closing the window is treated the same as pressing Stop.
			CancelingExtraction(sender, e);
		}
		public void SetProgressPara(Form owner, int max, int min)
		{
			this.Owner = owner;
			DxprogressBar.Maximum = max;
			DxprogressBar.Minimum = min;
			// The bar starts at the minimum. Min and max should be set before Value, or Value may
			// fall outside the range.
			DxprogressBar.Value = min;
			if (owner != null)
			{
				// Centres over the owner. For example, an owner at X=100 with width 800 and a
				// meter width of 400 gives x = 100 + 200 = 300.
				int x = owner.Location.X + (owner.Width  - this.Width) / 2;
				int y = owner.Location.Y + (owner.Height - this.Height) / 2;
				
				this.Location = new Point(x, y);
			}
			else
			{
				Screen s = Screen.PrimaryScreen;
				int x = (s.Bounds.Width  - this.Width) / 2;
				int y = (s.Bounds.Height - this.Height) / 2;
				
				this.Location = new Point(x, y);				
			}
		}

		#region Properties
		public string Caption
		{
			set
			{
				this.Text = value;
			}
			get
			{
				return this.Text;
			}
		}

		public string Status 
		{
			set
			{
				DxStatusText.Text = value;
			}
			get
			{
				return DxStatusText.Text;
			}
		}

		public string FileName
		{
			set
			{
				DxFileNameText.Text = value;
			}
			get
			{
				return DxFileNameText.Text;
			}

		}

		public string ProgressText
		{
			set
			{
				DxProgressText.Text = value;
			}
			get
			{
				return DxProgressText.Text;
			}
		}

		public int CurrentValue
		{
			set
			{
				// Values outside the range are ignored, because setting ProgressBar.Value out of
				// range would throw.
				if (value <= DxprogressBar.Maximum && value >= DxprogressBar.Minimum)
				{
					DxprogressBar.Value = value;
				}

				// For an unknown reason, the progress bar would hang when it reaches 100%
				// Unless I destroy the dialog, it won't continue the command. Therefore
				// this code.
				if (DxprogressBar.Value > DxprogressBar.Maximum)
					Dispose();
			}
			get
			{
				return DxprogressBar.Value;
			}
		}
		#endregion /* Properties */
	}

}
