/*
 * Reads the "Reporting" section of the configuration loaded through the ACConfig service, and
 * gathers the local IPv4 address and the current Windows user's account and display names.
 * Initialize loads the configuration into static fields the first time it succeeds, and
 * ReportingEnabled calls it before checking the cached section. GetCurrentUserInfo calls secur32's
 * GetUserNameEx twice with one shared buffer.
 */
using System;
using System.Linq;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.Reporting
{
    class Global
    {
        /// <summary>
        /// Cached parsed configuration root. It stays null until a load succeeds, so Initialize
        /// only reloads while it is null.
        /// </summary>
        private static RENLETEC.Xml.DataElement sm_oRootElement = null;
        private static RENLETEC.Xml.DataElement sm_oReportingElement = null;
        public static string ACTIVATE_PWD = "<ACTIVATE_PASSWORD>";

        [DllImport("secur32.dll", CharSet = CharSet.Auto)]
        public static extern int GetUserNameEx(int nameFormat, StringBuilder userName, ref int userNameSize); private static void Initialize()
        {
            // Any exception is swallowed and leaves the cached elements null, so ReportingEnabled
            // returns false and the next call tries the load again.
            try
            {
                if (sm_oRootElement == null)
                {
                    ACConfiguration.IACConfig oConfig = new ACConfiguration.ACConfig();
                    oConfig.Initialize(RENLETEC.Configuration.AscentInfo.ServerPath, RENLETEC.Configuration.AscentInfo.LocalPath);
                    sm_oRootElement = new RENLETEC.Xml.DataElement();
                    sm_oRootElement.SetXmlString(oConfig.Read());
                    sm_oReportingElement = sm_oRootElement.FindChildElementByName("Reporting");
                }
            }
            catch (Exception ex)
            {
            }
        }        public static bool ReportingEnabled()
        {
            bool bEnabled = false;

            Initialize();

            if (sm_oReportingElement != null && !sm_oReportingElement.IsNull())
            {
                string sEnable = sm_oReportingElement.GetStringAttribute("Enable", "0");
                // Only an Enable value of exactly "1" after trimming counts as enabled, so "true"
                // gives false; a missing attribute defaults to "0".
                bEnabled = (String.Compare("1", sEnable.Trim()) == 0 ? true : false);
            }

            return bEnabled;
        }

        public static string GetIPAddr()
        {
            string sIP = "";

            IPAddress[] oIPs = Dns.GetHostEntry(Dns.GetHostName()).AddressList;
            // Returns the first IPv4 address in DNS order and skips IPv6 entries. If there is
            // none, the empty string is returned.
            foreach (IPAddress oIP in oIPs)
            {
                if (oIP.AddressFamily == AddressFamily.InterNetwork)
                {
                    sIP = oIP.ToString();
                    break;
                }
            }

            return sIP;
        }

        /// <summary>
        /// Each ref argument is overwritten only when its GetUserNameEx call returns nonzero, so
        /// the caller's value survives a failed call.
        /// </summary>
        public static void GetCurrentUserInfo(ref string sUserID, ref string sDisplayName)
        {
            const int capacity = 1024;

            StringBuilder sbUserID = new StringBuilder(capacity);

            // Get UserID
            int nLength = sbUserID.Capacity;
            nLength = sbUserID.Capacity;
            // nLength is an in/out character count that the call changes, so it is reset to the
            // buffer capacity before each call.
            if (GetUserNameEx((int)EXTENDED_NAME_FORMAT.NameSamCompatible, sbUserID, ref nLength) != 0)
            {
                sUserID = sbUserID.ToString();

                //
                // If this is called from NT Service, process is not interactive and auto return "MachinName$"
                // And it should not convert to the system account by following code.
                //
                if (!System.Environment.UserInteractive && sUserID.IndexOf(System.Environment.MachineName + "$") >= 0)
                    sUserID = System.Security.Principal.WindowsIdentity.GetCurrent().Name;
            }

            // Get Display Name
            nLength = sbUserID.Capacity;
            if (GetUserNameEx((int)EXTENDED_NAME_FORMAT.NameDisplay, sbUserID, ref nLength) != 0)
            {
                sDisplayName = sbUserID.ToString();			
            }
        }
    }
}
