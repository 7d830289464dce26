using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Diagnostics;
using System.Reflection;

using Galtarix.RENLETEC.Forms;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Configuration;

using Galtarix.KHelpFinder;
using System.Drawing;
using System.ComponentModel;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// Displays an "About" dialog for Ascent Capture applications.
	/// </summary>
	public class AboutBoxForm : HelpForm
	{
		/// <summary>
		/// The help ID goes to HelpForm, which hooks HelpRequested so that F1 opens this topic.
		/// </summary>
		public AboutBoxForm(int nHelpID) : base(nHelpID)
		{
			AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread);

			InitializeComponent();
			
			// The picture changes only when a bitmap loads; on null, the image from the designer
			// resources stays.
			Bitmap oBitmap = DorvolinFormResourceManager.LoadOEMImage("About.bmp");
            if (oBitmap != null)
			{
				ctlPictureBox.Image = oBitmap;
			}

			lblAscentCapture.Text = DorvolinResourceManager.ReplaceProductTokens(lblAscentCapture.Text);
			Text = DorvolinResourceManager.ReplaceProductTokens(Text);

            //I am hiding the button here in case it is visible
            cmdTechSupport.Visible = false;

			// Create the Help System object 
			KChmHlpClass oHelpSystem = new KChmHlpClass();
			try
			{
				FileVersionInfo oFileVersion = GetFileVersionInfo();
				// The resource text of lblVersion is a composite format string whose {0} takes
				// ProductVersion.
				lblVersion.Text = String.Format(lblVersion.Text, oFileVersion.ProductVersion);

				string strDateRange = "";
				strDateRange = String.Format("1994-{0}", DateTime.Now.Year);

				lblCopyright.Text = lblCopyright.Text.Replace("{0}", strDateRange);		
			}
			finally
			{
				// Only a COM object can be released; the help finder may be a plain .NET object.
				if (Marshal.IsComObject(oHelpSystem))
					Marshal.ReleaseComObject(oHelpSystem);
			}
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof (AboutBoxForm));
			cmdOK = new Button();
			cmdTechSupport = new Button();
			lblAscentCapture = new Label();
			lblVersion = new Label();
			lblCopyright = new Label();
			
			grpSeparator = new GroupBox();
			ctlPictureBox = new PictureBox();
			lblDisclaimer = new Label();
			((ISupportInitialize) (ctlPictureBox)).BeginInit();
			SuspendLayout();
			// 
			// cmdOK
			// 
			cmdOK.DialogResult = DialogResult.OK;
			resources.ApplyResources(cmdOK, "cmdOK");
			cmdOK.Name = "cmdOK";
			// 
			// cmdTechSupport
			// 
			resources.ApplyResources(cmdTechSupport, "cmdTechSupport");
			cmdTechSupport.Name = "cmdTechSupport";
			cmdTechSupport.Click += cmdTechSupport_Click;
			// 
			// lblAscentCapture
			// 
			resources.ApplyResources(lblAscentCapture, "lblAscentCapture");
			lblAscentCapture.Name = "lblAscentCapture";
			// 
			// lblVersion
			// 
			resources.ApplyResources(lblVersion, "lblVersion");
			lblVersion.Name = "lblVersion";
			// 
			// lblCopyright
			// 
			resources.ApplyResources(lblCopyright, "lblCopyright");
			lblCopyright.Name = "lblCopyright";
			// 
			// grpSeparator
			// 
			resources.ApplyResources(grpSeparator, "grpSeparator");
			grpSeparator.Name = "grpSeparator";
			grpSeparator.TabStop = false;
			// 
			// ctlPictureBox
			// 
			ctlPictureBox.BorderStyle = BorderStyle.Fixed3D;
			resources.ApplyResources(ctlPictureBox, "ctlPictureBox");
			ctlPictureBox.Name = "ctlPictureBox";
			ctlPictureBox.TabStop = false;
			// 
			// lblDisclaimer
			// 
			resources.ApplyResources(lblDisclaimer, "lblDisclaimer");
			lblDisclaimer.Name = "lblDisclaimer";
			// 
			// AboutBoxForm
			// 
			AcceptButton = cmdOK;
			resources.ApplyResources(this, "$this");
			CancelButton = cmdOK;
			Controls.Add(lblDisclaimer);
			Controls.Add(ctlPictureBox);
			Controls.Add(grpSeparator);
			Controls.Add(lblCopyright);
			Controls.Add(lblVersion);
			Controls.Add(lblAscentCapture);
			Controls.Add(cmdTechSupport);
			Controls.Add(cmdOK);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "AboutBoxForm";
			ShowInTaskbar = false;
			((ISupportInitialize) (ctlPictureBox)).EndInit();
			ResumeLayout(false);
		}

		private void cmdTechSupport_Click(object sender, EventArgs e)
		{
			FileVersionInfo oFileVersion = GetFileVersionInfo();
			string strURL = "http://support.example/support/index.asp?p=capture&v=";

            // Minor is padded to two digits, so file version 7.5 becomes "7.05".
            string strVersion = string.Format("{0}.{1:00}", oFileVersion.FileMajorPart, oFileVersion.FileMinorPart);
			ProcessStartInfo oPSI = new ProcessStartInfo(strURL + strVersion);
			// Shell execution lets the system open the URL with its registered handler.
			oPSI.UseShellExecute = true;
			oPSI.WindowStyle = ProcessWindowStyle.Maximized;
			Process.Start(oPSI);
		}

		private static FileVersionInfo GetFileVersionInfo()
		{
			System.Reflection.Assembly oAssembly = System.Reflection.Assembly.GetExecutingAssembly();
			return FileVersionInfo.GetVersionInfo(oAssembly.Location);
		}

		#region -- Windows Form Designer generated code --

		private Button cmdOK;
		private Button cmdTechSupport;
		private Label lblAscentCapture;
		private Label lblVersion;
		private Label lblCopyright;
		private GroupBox grpSeparator;
		private PictureBox ctlPictureBox;
		private Label lblDisclaimer;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#endregion
	}
}
