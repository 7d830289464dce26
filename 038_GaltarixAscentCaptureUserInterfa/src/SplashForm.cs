using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using Galtarix.RENLETEC.Forms;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.ACLicClnt;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// <para>This class represents the form used for the Splash Screen. It contains a picture box
	/// control that displays the image and a timer control that controls the autoclose of
	/// the form.</para>
	/// </summary>
	[Guid("14D3EFCA-B607-4434-83D1-AABB0C21842C"),ClassInterface( ClassInterfaceType.None )]
	[ComVisible( true )]
	public class SplashForm : Form, ISplashForm
	{
		#region Constants

		/// <summary>
		/// the name of the key under which the information about the Registry Setting 
		/// for Splash Screen is stored. This is used to replace the default Splash Screen
		/// image with a user defined image.
		/// </summary>
		public const string cm_strSplashScreen = "SplashScreen";

		/// <summary>
		/// the name of the default image to be used as the Splash Screen
		/// </summary>
		public const string cm_strSplashBmp = "Splash.bmp";

		/// <summary>
		/// the name of the default image to be used as the Splash Screen for the enterprise version
		/// </summary>
		public const string cm_strEntSplashBmp = "SplashEnterprise.bmp";

		#endregion

		#region Embedded controls

		private PictureBox ctrlPictureBox;
		private Timer tmrShowSplash;
		private System.ComponentModel.IContainer components;
		#endregion
		
		#region Private members

		/// <summary>
		/// a flag indicating whether the splash window will be closed automatically
		/// </summary>
		private bool m_bAutoClose = true;

		/// <summary>
		/// the delay for closing the splash screen, starting from the moment it is displayed on the screen
		/// </summary>
		private int m_nAutoCloseDelay = 1000;

		#endregion

		#region Constructor

		/// <summary>
		/// Creates a new <i>SplashForm</i> object. This object is created without a parent. 
		/// </summary>
		public SplashForm()
		{
			InitializeComponent();
			// Any failure, such as a missing file, a licensing error or a missing resource, is
			// swallowed and leaves the designer image in place.
			try 
			{
				string strSplashScreen = GetRegistrySplashScreenSetting();
				if(strSplashScreen != null && strSplashScreen.Length > 0)
				{
					// Image.FromFile keeps the file locked while the image is in use.
					ctrlPictureBox.Image = Image.FromFile( strSplashScreen );
				}
				else
				{
					bool bEnterprise = false;
					bEnterprise = IsEnterprise();
					LoadBitmap( bEnterprise );
				}
			}
			catch
			{}

			// The picture box auto-sizes to its image, so the form is sized after the image is
			// chosen. This also runs when loading failed.
			Size = ctrlPictureBox.Size;
		}

		#endregion

		#region Public methods

		/// <summary>
		/// overriden to enable the display of the Splash Window
		/// </summary>
		new public void Show()
		{
			if( m_bAutoClose )
			{
				// AutoCloseDelay is in milliseconds and is read only here, so changing it after
				// Show has no effect. A value below 1 makes Timer.Interval throw.
				tmrShowSplash.Interval = m_nAutoCloseDelay;
				tmrShowSplash.Start();
			}
			base.Show();
			// DoEvents lets the splash paint at once, even if the caller then keeps the UI thread
			// busy.
			Application.DoEvents();
		}
		#endregion

		#region Override methods

		/// <summary>
		/// Clean up any resources being used
		/// </summary>
		/// <param name="disposing">false if called from finalizer; true otherwise</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion
		
		#region public properties

		/// <summary>
		/// Gets or sets the AutoClose property
		/// </summary>
		public bool EnableAutoClose
		{
			get
			{
				return m_bAutoClose;
			}
			set
			{
				m_bAutoClose = value;
			}
		}

		/// <summary>
		/// Gets or sets the AutoCloseDelay property
		/// </summary>
		public int AutoCloseDelay
		{
			get
			{
				return m_nAutoCloseDelay;
			}
			set
			{
				m_nAutoCloseDelay = value;
			}
		}
		#endregion

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SplashForm));
			this.ctrlPictureBox = new System.Windows.Forms.PictureBox();
			this.tmrShowSplash = new System.Windows.Forms.Timer(this.components);
			((System.ComponentModel.ISupportInitialize)(this.ctrlPictureBox)).BeginInit();
			this.SuspendLayout();
			// 
			// ctrlPictureBox
			// 
			this.ctrlPictureBox.Image = ((System.Drawing.Image)(resources.GetObject("ctrlPictureBox.Image")));
			this.ctrlPictureBox.Location = new System.Drawing.Point(0, 0);
			this.ctrlPictureBox.Margin = new System.Windows.Forms.Padding(0);
			this.ctrlPictureBox.Name = "ctrlPictureBox";
			this.ctrlPictureBox.Size = new System.Drawing.Size(367, 367);
			this.ctrlPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.ctrlPictureBox.TabIndex = 0;
			this.ctrlPictureBox.TabStop = false;
			// 
			// tmrShowSplash
			// 
			this.tmrShowSplash.Interval = 1000;
			this.tmrShowSplash.Tick += new System.EventHandler(this.tmrShowSplash_Tick);
			// 
			// SplashForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.AutoSize = true;
			this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.ClientSize = new System.Drawing.Size(367, 367);
			this.ControlBox = false;
			this.Controls.Add(this.ctrlPictureBox);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SplashForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "SplashForm";
			((System.ComponentModel.ISupportInitialize)(this.ctrlPictureBox)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region Timer Event handlers

		/// <summary>
		/// Event handler for the Tick event of the internal timer.
		/// </summary>
		/// <param name="sender">the window sending this event</param>
		/// <param name="e">the arguments for this event</param>
		private void tmrShowSplash_Tick(object sender, System.EventArgs e)
		{
			// The form closes on the first tick. The timer belongs to components and is disposed
			// with the form.
			Close();
		}

		#endregion

		private string GetRegistrySplashScreenSetting()
		{
			string sSplashScreen = AscentInfo.GetRegistrySetting( cm_strSplashScreen );
			return sSplashScreen;
		}

		/// <summary>
		/// this method verifies whether the enterprise license is installed 
		/// </summary>
		/// <returns>true if the license contains the BulkFixSpoilFeature for AC 5.0</returns>
		private bool IsEnterprise()
		{
			using ( LicClientConnection clicense = new LicClientConnection() )
			{
				bool bHasLicense = false;
				int nLicFeature = 15;	// = BulkFixSpoilFeature of AC 5.0
				// Any licensing failure counts as not enterprise.
				try
				{
					clicense.InitWithName( "ACUI" );
					bHasLicense = clicense.HasLicense( nLicFeature );
				}
				catch
				{
				}
				return bHasLicense;
			}
		}
		
		/// <summary>
		/// This method loads the bitmap depending on license value passed as argument to this
		/// method.
		/// </summary>
		/// <param name="bEnterprise">whether to load the enterprise license's bitmap or 
		/// the standard license bitmap</param>
		private void LoadBitmap( bool bEnterprise )
		{
			string sFile;
			if( bEnterprise )
			{
				sFile = cm_strEntSplashBmp;
			}
			else
			{
				sFile = cm_strSplashBmp;
			}

			//First, we attempt to load the bitmap from the Splash folder in the OEM folder.
			Bitmap bmpSplash = DorvolinFormResourceManager.LoadOEMImage( sFile );

			//If bmpSplash is NULL, we failed to load a bitmap from the OEM folder.  Therefore,
			//we will attempt to load the default bitmap from the resource file
			//embedded in this binary.
			if( bmpSplash == null )
			{
				Assembly assPB = Assembly.GetExecutingAssembly(); 
				// The resource name is the namespace plus the file name. A missing resource makes
				// the Bitmap constructor throw, which the constructor's catch absorbs.
				Stream fs = assPB.GetManifestResourceStream( "Galtarix.AscentCapture.UserInterface." + sFile );
				bmpSplash = new Bitmap( fs );
			}
			
			//Link the bitmap to the control.
			ctrlPictureBox.Image = bmpSplash;
		}


		void ISplashForm.Hide()
		{
			// Inside the explicit implementation, this.Hide() resolves to Control.Hide, not back
			// to this method.
			this.Hide();
		}
	}
}
