using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.GaltarixLicensing.KLC;
using Galtarix.VRS.Administration.Console.Tools;

namespace Galtarix.VRS.Administration.Console.Licensing
{
    /// <summary>
    /// Lets the main window recompute which sections may be used after the licence changed.
    /// </summary>
    public delegate void SetPanelAccess();

    /// <summary>
    /// The licensing panel: shows the licence state and activates or deactivates a licence
    /// through the licensing administration library.
    /// </summary>
    public class UserControlLicensing : XtraUserControl
    {
        public SetPanelAccess setPanelAccess;

        private readonly LicenseManager m_LicenseManager = new LicenseManager();
        private readonly CurrentLicenseState m_CurrentLicenseState = new CurrentLicenseState();
        private InstallationType m_InstallType;
        private bool m_ShowSuccessOnExit;

        private readonly LabelControl labelState = new LabelControl();
        private readonly TextBox textUserName = new TextBox();
        private readonly TextBox textCompany = new TextBox();
        private readonly TextBox textEmail = new TextBox();
        private readonly TextBox textPartNumber = new TextBox();
        private readonly TextBox textSerialNumber = new TextBox();
        private readonly TextBox textProductCode = new TextBox();
        private readonly SimpleButton buttonActivate = new SimpleButton();
        private readonly SimpleButton buttonDeactivate = new SimpleButton();

        public UserControlLicensing()
        {
            labelState.AutoSize = true;
            labelState.Location = new Point(8, 8);
            Controls.Add(labelState);

            int top = 40;
            foreach (var row in new Tuple<string, TextBox>[] {
                Tuple.Create("User name:", textUserName), Tuple.Create("Company:", textCompany),
                Tuple.Create("E-mail:", textEmail), Tuple.Create("Part number:", textPartNumber),
                Tuple.Create("Serial number:", textSerialNumber), Tuple.Create("Product code:", textProductCode) })
            {
                Controls.Add(new Label { Text = row.Item1, Location = new Point(8, top + 3), AutoSize = true });
                row.Item2.SetBounds(130, top, 260, 22);
                row.Item2.Name = "text" + row.Item1.Replace(" ", string.Empty).Replace("-", string.Empty).TrimEnd(':');
                Controls.Add(row.Item2);
                top += 30;
            }

            buttonActivate.Text = "&Activate";
            buttonActivate.Name = "buttonActivate";
            buttonActivate.SetBounds(130, top + 8, 120, 26);
            buttonActivate.Click += (s, e) => TryLicenseActivate(s, e);
            Controls.Add(buttonActivate);

            buttonDeactivate.Text = "&Deactivate";
            buttonDeactivate.Name = "buttonDeactivate";
            buttonDeactivate.SetBounds(270, top + 8, 120, 26);
            buttonDeactivate.Click += (s, e) => ReportResult(DeactivateNow(), "The licence could not be deactivated (status {0}).");
            Controls.Add(buttonDeactivate);
        }

        public LicenseManager LicenseManager
        {
            get { return m_LicenseManager; }
        }

        public CurrentLicenseState CurrentLicenseState
        {
            get { return m_CurrentLicenseState; }
        }

        public InstallationType InstallType
        {
            get { return m_InstallType; }
            set { m_InstallType = value; }
        }

        /// <summary>Installed for an OEM, as the licensing library reports.</summary>
        public bool OEMOnlyInstall
        {
            get { return KAdminServices.GetOEMState() != OEMState.NotOEM; }
        }

        /// <summary>Installed for an OEM as an upgrade.</summary>
        public bool OEMUpgrade
        {
            get { return KAdminServices.GetOEMState() == OEMState.OEMUpgrade; }
        }

        /// <summary>Set by a successful activation, until the success has been shown.</summary>
        public bool ShowSuccessOnExit
        {
            get { return m_ShowSuccessOnExit; }
        }

        public void LoadSettings()
        {
            m_CurrentLicenseState.UpdateLicenseState(true, false, null);
            ShowState();
        }

        /// <summary>The licence is kept by the licensing library; the panel has nothing to save.</summary>
        public void SaveSettings()
        {
        }

        /// <summary>The dialog may close once a licence is active.</summary>
        public bool AllowLicenseDialogClose()
        {
            return m_CurrentLicenseState.TheLicenseState == TheLicenseState.Activated;
        }

        public void ShowActivationSuccess(IWin32Window owner)
        {
            m_ShowSuccessOnExit = false;
            Utilities.ShowInformation(owner, "The licence has been activated.", Properties.Resources.ApplicationName);
        }

        /// <summary>
        /// Checks the entries, asks the licensing library to activate, and tells the user the
        /// outcome. True when the licence is active.
        /// </summary>
        public bool TryLicenseActivate(object sender, EventArgs e)
        {
            LicenseValidationError error = Validate(textUserName.Text, textCompany.Text, textEmail.Text, textPartNumber.Text, textSerialNumber.Text, textProductCode.Text);
            if (error != LicenseValidationError.NoError)
            {
                Utilities.ShowError(this, "The licence cannot be activated: " + error + ".", Properties.Resources.ApplicationName);
                return false;
            }

            int result = m_LicenseManager.Activate(textUserName.Text, textCompany.Text, textEmail.Text, textPartNumber.Text, textSerialNumber.Text, textProductCode.Text);
            if (!ReportResult(result, "The licensing service refused the activation (status {0})."))
            {
                return false;
            }

            m_ShowSuccessOnExit = true;
            return true;
        }

        /// <summary>The first entry that is missing, in the order of the form.</summary>
        private static LicenseValidationError Validate(string userName, string company, string email, string partNumber, string serialNumber, string productCode)
        {
            if (string.IsNullOrEmpty(userName)) return LicenseValidationError.UserNameEmpty;
            if (string.IsNullOrEmpty(company)) return LicenseValidationError.CompanyNameEmpty;
            if (string.IsNullOrEmpty(email)) return LicenseValidationError.EmailEmpty;
            if (string.IsNullOrEmpty(partNumber)) return LicenseValidationError.PartNumberEmpty;
            if (string.IsNullOrEmpty(serialNumber)) return LicenseValidationError.SerialNumberEmpty;
            if (string.IsNullOrEmpty(productCode)) return LicenseValidationError.ProductCodeEmpty;
            return LicenseValidationError.NoError;
        }

        /// <summary>Asks the licensing library to deactivate the licence; its status code.</summary>
        public int DeactivateNow()
        {
            int result = m_LicenseManager.Deactivate();
            m_CurrentLicenseState.UpdateLicenseState(true, false, null);
            return result;
        }

        /// <summary>
        /// Switches the Elite demo mode setting off, or on when the licensing library allows it;
        /// the library's status code, 0 for success.
        /// </summary>
        public int ToggleDemoMode()
        {
            if (!Utilities.VRSEliteDemoMode)
            {
                int result = m_LicenseManager.RequestDemoMode();
                if (result != 0)
                {
                    return result;
                }
            }

            Utilities.VRSEliteDemoMode = !Utilities.VRSEliteDemoMode;
            return 0;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible)
            {
                ShowState();
            }
        }

        /// <summary>Shows an error for a non-zero status, or takes up the new licence state.</summary>
        private bool ReportResult(int result, string errorFormat)
        {
            if (result != 0)
            {
                Utilities.ShowError(this, string.Format(errorFormat, result), Properties.Resources.ApplicationName);
                return false;
            }

            m_CurrentLicenseState.UpdateLicenseState(true, false, null);
            ShowState();
            if (setPanelAccess != null)
            {
                setPanelAccess();
            }
            return true;
        }

        private void ShowState()
        {
            labelState.Text = string.Format("Licence state: {0}    Machine: {1}", m_CurrentLicenseState.TheLicenseState, m_CurrentLicenseState.MachineID);
            buttonDeactivate.Enabled = m_CurrentLicenseState.TheLicenseState == TheLicenseState.Activated;
        }
    }
}
