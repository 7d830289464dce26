using System;
using System.Windows.Forms;
using Galtarix.CondorCentral;
using Galtarix.GaltarixLicensing.KLC;
using Galtarix.VRS.Administration.Console.Tools;

namespace Galtarix.VRS.Administration.Console.Licensing
{
    /// <summary>
    /// The licence as the licensing administration library reports it. The state is UNKNOWN until
    /// the first UpdateLicenseState.
    /// </summary>
    public class CurrentLicenseState
    {
        private TheLicenseState m_LicenseState = TheLicenseState.UNKNOWN;
        private VrsLicenseLevel m_ProductLevel = VrsLicenseLevel.Unknown;
        private string m_OEMName = string.Empty;
        private string m_VrsVersion = string.Empty;
        private string m_Scanner = string.Empty;

        public TheLicenseState TheLicenseState
        {
            get { return m_LicenseState; }
        }

        public VrsLicenseLevel ProductLevel
        {
            get { return m_ProductLevel; }
        }

        public string OEMName
        {
            get { return m_OEMName; }
        }

        public string VrsVersion
        {
            get { return m_VrsVersion; }
        }

        public string Scanner
        {
            get { return m_Scanner; }
        }

        public string MachineID
        {
            get { return Environment.MachineName; }
        }

        // The licence holder and the OEM registration: the library reports none of them while no
        // licence is installed.
        public string UserName { get; private set; }

        public string Company { get; private set; }

        public string Email { get; private set; }

        public string RegistrationName { get; private set; }

        public string RegistrationCode { get; private set; }

        public int RegistrationGraceDaysLeft { get; private set; }

        public bool Registered { get; private set; }

        public bool CorporateRegistration { get; private set; }

        /// <summary>
        /// Reads the licence again when updateState is set or nothing has been read yet; otherwise
        /// only the version and scanner. With showDialogs, a missing licence is reported to the user.
        /// </summary>
        public void UpdateLicenseState(bool updateState, bool showDialogs, IWin32Window owner)
        {
            if (updateState || m_LicenseState == TheLicenseState.UNKNOWN)
            {
                OEMState oemState = KAdminServices.GetOEMState();
                m_OEMName = (oemState == OEMState.NotOEM) ? string.Empty : Utilities.c_GaltarixVRSOEMBasic;
                m_LicenseState = KAdminServices.IsLicensed() ? TheLicenseState.Activated : TheLicenseState.Inactive;
                m_ProductLevel = (m_LicenseState == TheLicenseState.Activated) ? VrsLicenseLevel.VRSProduction : VrsLicenseLevel.Unknown;
            }

            m_VrsVersion = Utilities.GetVersionInfo(m_OEMName);
            m_Scanner = Utilities.GetScannerID();

            if (showDialogs && m_LicenseState != TheLicenseState.Activated)
            {
                Utilities.ShowWarning(owner, "No licence is activated on this computer.", Properties.Resources.ApplicationName);
            }
        }

        /// <summary>
        /// The rows of the About panel, by the positions that Utilities names (c_abLicenseLevel to
        /// c_abOEMLevel). The OEM rows stay empty unless the OEM installation is registered.
        /// </summary>
        public string[] GetAboutBoxData(InstallationType installType, ICondorAll condorSettings)
        {
            UpdateLicenseState(false, false, null);

            string[] data = new string[8];
            data[Utilities.c_abLicenseLevel] = m_ProductLevel.ToString();
            data[Utilities.c_abLicenseState] = m_LicenseState.ToString();
            data[Utilities.c_abVrsVersion] = m_VrsVersion;
            data[Utilities.c_abScanner] = m_Scanner;
            data[Utilities.c_abShowAll] = (m_LicenseState == TheLicenseState.Activated) ? Utilities.c_Yes : Utilities.c_No;
            data[Utilities.c_abOEMName] = Registered ? m_OEMName : string.Empty;
            data[Utilities.c_abRegistration] = Registered ? RegistrationName : string.Empty;
            data[Utilities.c_abOEMLevel] = Utilities.c_Basic;
            return data;
        }
    }
}
