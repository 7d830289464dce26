/*
 * Displays the licence holder, the OEM details and the registration state, and registers the OEM
 * installation through the LicenseManager that the main window assigns. The main window sets the
 * public properties before showing the panel. Each time the panel becomes visible, the details
 * label and both text boxes are refilled from those properties. A successful registration updates
 * Registered, CorporateRegistration and the registration name and code, and asks the main window
 * to reread the licence state. When the panel was started from VRS, it also closes the dialog.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.VRS.Administration.Console.Licensing;
using Galtarix.VRS.Administration.Console.Tools;

namespace Galtarix.VRS.Administration.Console.Registration
{
    /// <summary>Asks the main window to read the licence state again.</summary>
    public delegate void UpdateLicenseState(bool updateState, bool showDialogs);

    /// <summary>Asks the main window to close.</summary>
    public delegate void CloseDialog();

    /// <summary>
    /// The registration panel: shows the licence holder and the OEM registration, and registers
    /// the OEM installation under a name and code through the licensing administration library.
    /// </summary>
    public class UserControlRegistration : XtraUserControl
    {
        /// <summary>
        /// Invoked after a successful registration with updateState true and showDialogs false;
        /// when it is null, the call is skipped.
        /// </summary>
        public UpdateLicenseState updateLicenseState;
        /// <summary>
        /// Used only when CalledFromVRS is set, after a successful registration.
        /// </summary>
        public CloseDialog closeDialog;

        private readonly LabelControl labelDetails = new LabelControl();
        private readonly TextBox textName = new TextBox();
        private readonly TextBox textCode = new TextBox();
        private readonly SimpleButton buttonRegister = new SimpleButton();

        public UserControlRegistration()
        {
            labelDetails.AutoSize = true;
            labelDetails.Location = new Point(8, 8);
            Controls.Add(labelDetails);

            Controls.Add(new Label { Text = "Registration name:", Location = new Point(8, 183), AutoSize = true });
            textName.Name = "textRegistrationName";
            textName.SetBounds(150, 180, 240, 22);
            Controls.Add(textName);
            Controls.Add(new Label { Text = "Registration code:", Location = new Point(8, 213), AutoSize = true });
            textCode.Name = "textRegistrationCode";
            textCode.SetBounds(150, 210, 240, 22);
            Controls.Add(textCode);

            buttonRegister.Text = "&Register";
            buttonRegister.Name = "buttonRegister";
            buttonRegister.SetBounds(150, 246, 120, 26);
            buttonRegister.Click += buttonRegister_Click;
            Controls.Add(buttonRegister);
        }

        public string UserName { get; set; }

        public string Company { get; set; }

        public string Email { get; set; }

        public string OEMName { get; set; }

        public string VrsVersion { get; set; }

        public string Scanner { get; set; }

        public string MachineID { get; set; }

        public string RegistrationName { get; set; }

        public string RegistrationCode { get; set; }

        public int GraceDaysLeft { get; set; }

        public bool Registered { get; set; }

        public bool CorporateRegistration { get; set; }

        public LicenseManager LicenseManager { get; set; }

        public bool CalledFromVRS { get; set; }

        /// <summary>
        /// Registers the OEM installation under the name and code; the licensing library's status
        /// code, 0 for success. A missing name or code is refused here.
        /// </summary>
        public int RegisterCorporateCode(string regName, string regCode, LicenseManager licenseManager)
        {
            // TextBox text is never null, so blank boxes reach this check and yield the
            // LicenseCodeEmpty status without calling the licensing library.
            if (string.IsNullOrEmpty(regName) || string.IsNullOrEmpty(regCode))
            {
                return (int)LicenseValidationError.LicenseCodeEmpty;
            }

            // A non-zero status leaves every property unchanged and is passed back as is.
            int result = licenseManager.RegisterOEM(regName, regCode);
            if (result == 0)
            {
                Registered = true;
                CorporateRegistration = true;
                RegistrationName = regName;
                RegistrationCode = regCode;
                if (updateLicenseState != null)
                {
                    // The properties are already updated when this handler runs.
                    updateLicenseState(true, false);
                }
            }
            return result;
        }

        /// <summary>A registered installation may close; otherwise the user decides.</summary>
        public bool AllowRegistrationClose()
        {
            // The question is asked only when the installation is not registered. The second
            // button is the default, and any answer other than Yes returns false.
            return Registered
                || Utilities.AskQuestion(this, "The installation is not registered. Close anyway?", Properties.Resources.ApplicationName, MessageBoxDefaultButton.Button2) == DialogResult.Yes;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible)
            {
                labelDetails.Text = string.Format(
                    "User name: {0}\nCompany: {1}\nE-mail: {2}\nOEM: {3}\nVersion: {4}\nScanner: {5}\nMachine: {6}\nRegistered: {7}",
                    UserName, Company, Email, OEMName, VrsVersion, Scanner, MachineID,
                    Registered ? RegistrationName : "no (" + GraceDaysLeft + " days of grace left)");
                // Refilling on every show replaces anything typed but not registered with the
                // stored name and code.
                textName.Text = RegistrationName;
                textCode.Text = RegistrationCode;
            }
        }

        private void buttonRegister_Click(object sender, EventArgs e)
        {
            // The LicenseManager property must be set before a click with a non-empty name and
            // code.
            int result = RegisterCorporateCode(textName.Text, textCode.Text, LicenseManager);
            if (result != 0)
            {
                // The status number is shown to the user, including the LicenseCodeEmpty value for
                // blank input.
                Utilities.ShowError(this, string.Format("The registration was refused (status {0}).", result), Properties.Resources.ApplicationName);
                return;
            }

            Utilities.ShowInformation(this, "The installation has been registered.", Properties.Resources.ApplicationName);
            // Outside VRS, the panel stays open after success and shows only the confirmation.
            if (CalledFromVRS && closeDialog != null)
            {
                closeDialog();
            }
        }
    }
}
