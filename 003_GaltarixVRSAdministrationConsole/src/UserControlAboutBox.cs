#region File Description
/**
 * User control to be used in an About Box.
 *  
 * Contains controls to display the copyright statment and the license details.
 **/
#endregion

#region Using Directives (UserControlAboutBox.cs)

using System;
using Galtarix.VRS.Administration.Console.Tools;
using DevExpress.XtraEditors;
using System.Windows.Forms;

#endregion

namespace Galtarix.VRS.Administration.Console.AboutBox
{
    public partial class UserControlAboutBox : DevExpress.XtraEditors.XtraUserControl
    {
        #region Public Properties (OEMResourceManager & LicenseData)

        /// <summary>
        /// Sets the OEM-specific user resources.
        /// </summary>
        public OEMResourceManager oemResourceManager
        {
            // Write-only; the value is read only by the VisibleChanged handler, so it must be set
            // before the control is shown. A later change shows only after visibility toggles
            // again.
            set
            {
                this.m_OEMResourceManager = value;
            }
        }
        /// <summary>
        /// When null, the VisibleChanged handler does nothing and the controls keep their designer
        /// state.
        /// </summary>
        private OEMResourceManager m_OEMResourceManager;

        /// <summary>
        /// Sets the license data array extracted from the license file.
        /// </summary>
        public string[] LicenseData
        {
            // Like the OEM resource setter, this only stores the array, and it takes effect on the
            // next time the control becomes visible.
            set
            {
                this.m_LicenseData = value;
            }
        }
        /// <summary>
        /// The handler reads positions by index: 0 level, 1 state, 2 version, 3 scanner, 4 the
        /// "yes" flag for showing the level, 5 the registration trigger, 6 the registration text,
        /// and 7 the edition code. Index 5 is always read, so the array needs at least six
        /// elements, and eight when element 5 is non-empty.
        /// </summary>
        private string[] m_LicenseData;

        #endregion

        #region Public Methods

        /// <summary>
        /// Constructor, initializes the visual component.
        /// </summary>
        public UserControlAboutBox()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Loads the configuration settings.
        /// </summary>
        public void LoadSettings()
        {
            using (AdminConfigUtility _AdminConfigUtility = new AdminConfigUtility())
            {
                AdminConfig _AdminConfig = _AdminConfigUtility.Load();
            }
        }

        /// <summary>
        /// Saves the configuration settings.
        /// </summary>
        public void SaveSettings()
        {
            using (AdminConfigUtility _AdminConfigUtility = new AdminConfigUtility())
            {
                AdminConfig _AdminConfig = _AdminConfigUtility.Load();
                // Writes the configuration back through the same utility instance it was loaded
                // with, before the using block disposes it.
                _AdminConfigUtility.Save(_AdminConfig);
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Event: triggered when the user control becomes visible, rendering the license data.
        /// </summary>
        private void UserControlAboutBox_VisibleChanged(object sender, EventArgs e)
        {
            // Runs on both show and hide; only the transition to visible refreshes the display.
            if (Visible)
            {
                if (this.m_OEMResourceManager != null)
                {
                    this.BackgroundImage = this.m_OEMResourceManager.AboutEliteImage;
                    this.BackgroundImageLayout = ImageLayout.Stretch;

                    this.labelCopyright.Text = this.m_OEMResourceManager.Copyright;
                    this.memoEditFullCopyright.Text = this.m_OEMResourceManager.FullCopyright;

                    // Registration is hidden by default and shown again only by the non-empty
                    // index 5 branch below.
                    this.labelRegistration.Visible = false;
                    this.labelRegistrationValue.Text = string.Empty;

                    if (m_LicenseData != null)
                    {
                        this.labelLicenseState.Visible = true;
                        this.labelProductVersion.Visible = true;
                        this.labelScanner.Visible = true;

                        this.labelStateValue.Text = this.m_LicenseData[1];
                        this.labelVersionValue.Text = this.m_LicenseData[2];
                        this.labelScannerValue.Text = this.m_LicenseData[3];

                        // Equals is case-sensitive and ordinal, so "Yes" hides the level. A null
                        // element 4 would throw here.
                        bool enableLicenseLevel = this.m_LicenseData[4].Equals("yes");
                        this.labelLicenseLevel.Visible = enableLicenseLevel;
                        this.labelLevelValue.Text = enableLicenseLevel ? this.m_LicenseData[0] : string.Empty;

                        if (!string.IsNullOrEmpty(this.m_LicenseData[5]))
                        {
                            // Example: element 7 "P" picks the professional image. "p", "B" or any
                            // other value picks the basic image.
                            this.BackgroundImage = this.m_LicenseData[7].Equals("P") ? (this.m_OEMResourceManager.AboutProfessionalImage) : (this.m_OEMResourceManager.AboutBasicImage);

                            this.labelCopyright.Visible = true;
                            this.memoEditFullCopyright.Visible = false;
                            this.labelRegistration.Visible = true;

                            this.labelRegistrationValue.Text = this.m_LicenseData[6];
                            this.labelLevelValue.Text = this.m_LicenseData[7].Equals("P") ? "Professional" : "Basic";
                        }
                    }
                    else
                    {
                        // Without license data, the captions are hidden and the values cleared, so
                        // nothing left from an earlier display remains.
                        this.labelLicenseLevel.Visible = false;
                        this.labelLicenseState.Visible = false;
                        this.labelProductVersion.Visible = false;
                        this.labelScanner.Visible = false;

                        this.labelLevelValue.Text = string.Empty;
                        this.labelStateValue.Text = string.Empty;
                        this.labelVersionValue.Text = string.Empty;
                        this.labelScannerValue.Text = string.Empty;
                    }

                    // Colours are applied after both branches, so every label and the memo take
                    // the OEM colours whether license data exists or not.
                    this.labelCopyright.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.memoEditFullCopyright.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelLicenseLevel.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelLicenseState.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelProductVersion.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelScanner.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelRegistration.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelLevelValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelStateValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelVersionValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelScannerValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.labelRegistrationValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                    this.memoEditFullCopyright.BackColor = this.m_OEMResourceManager.AboutBackColor;
                }
            }
        }

        #endregion
    }
}
