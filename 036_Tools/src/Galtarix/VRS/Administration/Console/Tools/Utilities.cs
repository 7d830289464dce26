/*
 * Gathers static helpers the console shares: constants for registry keys, config-parameter
 * categories and value names, and thin wrappers that read and write those parameters through
 * DorvolinConfigIO.KCIOConfigParam. Higher-level helpers build on the typed getters: the install
 * type, shared folder, install directory, profiles folder and demo flag each read one parameter
 * under VirtualRescanCategory or CondorCategory. App state and theme go through AdminConfigUtility
 * by loading the whole config, changing one field and saving it back. Two static fields hold
 * state: the ribbon form found on the first successful lookup, and the installed flag that
 * IsKCInstalled reports only after KCInstalled has run.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Xml;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Diagnostics;
using Galtarix.Eclipse.Toolkit;
using Galtarix.GaltarixLicensing.KLC;
using DevExpress.XtraEditors;
using DevExpress.XtraBars;
using Microsoft.Win32;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public static class Utilities
    {
        #region Constants

        // Registry Keys
        public const string c_regKeySoftware_Galtarix_Condor_V10_ScannerID = @"Software\Galtarix\Condor\V1.0\ScannerID";
        public const string c_regKeySoftware_Galtarix_Condor = @"Software\Galtarix\Condor";
        public const string c_regKeySoftware_Galtarix_VirtualReScan = @"Software\Galtarix\VirtualRescan";

        public const string c_regKeySoftware_Galtarix_AscentCapture = @"Software\Galtarix Image Products\Ascent Capture\3.0";
        /// <summary>
        /// Same key as the one above, under the WOW6432Node branch; KCInstalled picks between the
        /// two.
        /// </summary>
        public const string c_regKeySoftware_Galtarix_AscentCapture_64bit = @"Software\WOW6432Node\Galtarix Image Products\Ascent Capture\3.0";
        #region ConfigParams recommended to use the Config Param Manager Utility

        // ConfigParam Values with prefix for use with the Config Param Manager
        public static string CondorCategory
        {
            // Same registry path as c_regKeySoftware_Galtarix_Condor, written as a full
            // HKEY_LOCAL_MACHINE path behind the KFXREGISTRY prefix used for config-parameter
            // categories.
            get { return @"KFXREGISTRY\Registry\HKEY_LOCAL_MACHINE\Software\Galtarix\Condor"; }
        }
        public static string CondorCategoryScannerID
        {
            get { return @"KFXREGISTRY\Registry\HKEY_LOCAL_MACHINE\Software\Galtarix\Condor\V1.0\ScannerID"; }
        }
        public static string VRSInput
        {
            // A VRSSETTINGS category rather than a registry path; its last segment matches
            // c_VRSInput.
            get { return @"VRSSETTINGS\VRSINPUT\VRSInput"; }
        }
        public static string VirtualRescanCategory
        {
            get { return @"KFXREGISTRY\Registry\HKEY_LOCAL_MACHINE\Software\Galtarix\VirtualRescan"; }
        }

        // Import folder defaults
        public static string Galtarix200Defaults
        {
            get { return @"VRSSETTINGS\GALTARIX200\Defaults"; }
        }
        #endregion

        public const string c_Version = "Version";
        public const string c_GaltarixVersion = "GaltarixVersion";
        public const string c_Selected = "Selected";
        public const string c_VRSINPUT = "VRSINPUT";
        public const string c_VRSInput = "VRSInput";
        public const string c_InstallDir = "InstallDirectory";
        public const string c_VRSEliteDemo = "VRSEliteDemo";
        public const string c_Activate = "Activate";
        public const string c_Deactivate = "Deactivate";
        public const string c_TextFormat = "{0}.txt";
        public const string c_Galtarix_VRS = @"Galtarix\VRS";
        // InstallType
        public const string c_InstallType = "InstallType";
        // path to navigate to help topic
        public const string c_VRSHelpNodes = @"Help\VRS\";
        public const string c_Elite = "Elite";
        public const string c_GaltarixVRS = "Galtarix VRS";
        public const string c_GaltarixVRSOEMPro = "Professional";
        public const string c_GaltarixVRSOEMBasic = "Basic";
        public const string c_Yes = "yes";
        public const string c_No = "no";
        public const string c_Basic = "B";
        public const string c_Professional = "P";
        // array bound dictionary for displaying the versioning info
        public const int c_abLicenseLevel = 0;
        /// <summary>
        /// These are index positions into an array of version-info strings, from the license level
        /// at 0 to the OEM level at 7, so an array needs eight elements to hold every index.
        /// </summary>
        public const int c_abLicenseState = 1;
        public const int c_abVrsVersion = 2;
        public const int c_abScanner = 3;
        public const int c_abShowAll = 4;
        public const int c_abOEMName = 5;
        public const int c_abRegistration = 6;
        public const int c_abOEMLevel = 7;
        // VirtualRescan
        public const string c_SharedServer = "SharedElementServer";
        public const string c_SharedFolder = "SharedElementFolder";
        public const string c_Profiles = "Profiles";
        public const string c_TrainingData = "TrainingData";
        public const string c_bin = "bin";
        public const string c_SharedExt = ".shared";
        // language
        public const string c_VRSLanguage = "VRSLanguage";
        public const string c_VRSLanguageID = "VRSLanguageID";
        // multicore policy
        public const string c_MulticorePolicy = "MulticorePolicy";
        public const int c_Automatic = 0;
        public const int c_ForceOn = 1;
        public const int c_ForceOff = 2;

        // Capture
        public const string c_kcCurrentVersion = "CurrentVersion";
        /// <summary>
        /// Name of an environment variable; KCInstalled takes its presence as the sign of a 64-bit
        /// system.
        /// </summary>
        public const string c_ProgramFilesX86 = "ProgramFiles(x86)";

        // skin gallery path
        public const string c_SkinGalleryPath = @"Galtarix\VRSAdministrationConsole\SkinGallery";
        public const string c_BlueTheme = "Blue";
        public const string c_bmp = ".bmp";
        public const string c_hoverbmp = "_hover.bmp";

        //VRS Access file
        public const string c_VRSAccessFile = @"VRSAccess.xml";
        /// <summary>
        /// XPath queries into the access file; CheckVRSAccess compares each node's text with "1".
        /// </summary>
        public const string c_DisableAllAdmin = "/VRSAccess/DisableAllAdmin";
        public const string c_DisablePublish = "/VRSAccess/DisablePublish";

        public const string c_VRS_LIC = "Galtarix VRS Licensing";
        public const string c_VRS_REG = "Galtarix VRS Registration";
        public const string c_VRS_REP = "Galtarix VRS Repository";
        public const string c_VRS_VAC = "Galtarix VRS Administration Console";
        public const string c_VRS_DH = "Galtarix VRS Device Health";

        public const string c_VAC_exe = "VRSAdministrationConsole.exe";
        public const string c_Register = "register";

        #endregion

        public delegate void SettingsUpdateDelegate();
        /// <summary>
        /// Cache for GetMainForm; once set it is never cleared here, so later calls return the same
        /// form, even from threads that cannot read Application.OpenForms.
        /// </summary>
        private static Form m_lastMainForm = null;
        /// <summary>
        /// Result of the last KCInstalled call; false until that method runs.
        /// </summary>
        private static bool m_KCInstalled = false;
        /// <summary>
        /// Read-modify-write: the whole config is loaded so that only AppState differs when it is
        /// saved back.
        /// </summary>
        public static void SetAppState(int iState)
        {
            using (AdminConfigUtility adminConfigUtility = new AdminConfigUtility())
            {
                AdminConfig ac = adminConfigUtility.Load();
                ac.AppState = iState;
                adminConfigUtility.Save(ac);
            }
        }

        public static int GetAppState()
        {
            using (AdminConfigUtility adminConfigUtility = new AdminConfigUtility())
            {
                AdminConfig ac = adminConfigUtility.Load();
                return ac.AppState;
            }
        }

        public static void SetAppTheme(string strTheme)
        {
            using (AdminConfigUtility adminConfigUtility = new AdminConfigUtility())
            {
                // write the theme name to the admin config file.
                AdminConfig ac = adminConfigUtility.Load();
                // A null or empty theme skips the save, so the file keeps its last used theme.
                if (!string.IsNullOrEmpty(strTheme) && strTheme.Length > 0)
                {
                    ac.LastUsedTheme = strTheme;
                    adminConfigUtility.Save(ac);
                }
            }
        }

        // If KLC server is not found, will try to get these two values for the info display
        public static string GetVersionInfo(string oemName)
        {
            // Calling the licensing api to get the VRS version.
            string version = KAdminServices.GetVersionInfo();

            // If the Galtarix Traditional is not present, need to look up for the availability of GaltarixVersionNumber
            if (string.IsNullOrEmpty(version))
            {
                // Fallback when the licensing call returns nothing: GaltarixVersion first, then
                // the plain Version parameter under the same Condor category.
                version = DorvolinConfigIO.KCIOConfigParam.GetConfigParamStr(Utilities.CondorCategory, Utilities.c_GaltarixVersion);

                if (string.IsNullOrEmpty(version)) // For desktop/workstation there's no GaltarixVersionNumber, have use version instead
                {
                    version = DorvolinConfigIO.KCIOConfigParam.GetConfigParamStr(Utilities.CondorCategory, c_Version);
                }

                // Append the OEM string
                if (!string.IsNullOrEmpty(oemName))
                {
                    // Only the fallback path gets the OEM name appended, so "10.5" with oemName
                    // "Pro" becomes "10.5 Pro", while a version from the licensing call is
                    // returned as it is.
                    version = string.Format("{0} {1}", version, oemName);
                }
            }

            return version;
        }

        // Get Current Scanner Selection from VRSSettings file
        public static string GetScannerID()
        {
            try
            {
                // A null result and any exception both turn into string.Empty, the exception after
                // being logged, so callers get neither null nor a throw.
                string CurrentScannerID = DorvolinConfigIO.KCIOConfigParam.GetConfigParamStr(Utilities.CondorCategoryScannerID, Utilities.c_Selected);
                return string.IsNullOrEmpty(CurrentScannerID) ? string.Empty : CurrentScannerID;
            }
            catch (Exception exp)
            {
                LogManager.GetInstance().Log("GetScannerID()", exp);
                return string.Empty;
            }
        }

        public static string GetConfigParamString(string category, string name)
        {
            // Normalizes null to string.Empty, so callers such as GetInstallationType and
            // ProfilesFolder can use the result directly.
            string param = DorvolinConfigIO.KCIOConfigParam.GetConfigParamStr(category, name);
            if (! string.IsNullOrEmpty(param))
            {
                return param;
            }

            return string.Empty;
        }

        public static void SetConfigParamString(string category, string name, string value)
        {
            DorvolinConfigIO.KCIOConfigParam.SetConfigParamStr(category, name, value);
        }

        // Overload Get Function with default int value set in case configparam.xml is not existed
        public static int GetConfigParamInt(string category, string name, int defaultValue)
        {
            // The return value comes from the out parameter alone; the language requires the call
            // to assign it, so this initial 0 is always overwritten.
            int result = 0;
            DorvolinConfigIO.KCIOConfigParam.GetConfigParamInt(category, name, out result, defaultValue);
            return result;
        }

        public static void SetConfigParamInt(string category, string name, int value)
        {
            DorvolinConfigIO.KCIOConfigParam.SetConfigParamInt(category, name, value);
        }

        public static string RefineMessageToMultipleLine(string strMessage, int size)
        {
            // Breaks the message into lines of at most size characters, at the last space where possible
            string ReturnStr = string.Empty;
            string strSub = string.Empty;

            // Recursion stops once the remainder fits in size characters; a message already that
            // short comes back unchanged.
            if (strMessage.Length > size)
            {
                strSub = strMessage.Substring(0, size);
                int index = strSub.LastIndexOf(" ");

                // The test is index > 0 rather than >= 0 because a space at position 0 would give
                // an empty first line, so that case takes the hard cut below.
                if (index > 0)
                {
                    ReturnStr = strSub.Substring(0, index + 1) + "\n";
                    // The words after the last space are carried into the next round, and the
                    // space stays at the end of the emitted line. With size 10, "hello world
                    // again" cuts to "hello worl", finds the space at 5, emits "hello " plus a
                    // newline and recurses on "world again", which emits "world " plus a newline
                    // and leaves "again".
                    strMessage = strSub.Substring(index + 1) + strMessage.Substring(size);
                }
                else
                {
                    // No usable space means the line is cut at exactly size characters, splitting
                    // a word.
                    ReturnStr = strSub + "\n";
                    strMessage = strMessage.Substring(size);
                }

                return ReturnStr + Utilities.RefineMessageToMultipleLine(strMessage, size);
            }

            return strMessage;
        }

        public static Form GetMainForm()
        {
            // Since Application.OpenForms can only be accessed from within the UI thread,
            // the result has to be stored statically

            if (m_lastMainForm == null)
            {
                // Each ribbon form in the open list overwrites the previous match, so the last one
                // found is kept. If none is open, the cache stays null and the search runs again
                // on the next call.
                foreach (Form form in Application.OpenForms)
                {
                    var frm = form as DevExpress.XtraBars.Ribbon.RibbonForm;
                    if (frm != null) m_lastMainForm = form;
                }
            }

            return m_lastMainForm;
        }

        public static void SetSuperTip(BaseControl baseControl, string newToolTip)
        {
            // A new single-item SuperToolTip is built on each call and replaces whatever tip the
            // control had.
            DevExpress.Utils.ToolTipItem toolTipItem1 = new DevExpress.Utils.ToolTipItem();

            toolTipItem1.Text = newToolTip;
            // Create a SuperToolTip.
            DevExpress.Utils.SuperToolTip superToolTip = new DevExpress.Utils.SuperToolTip();

            superToolTip.Items.Add(toolTipItem1);
            // Assign the SuperToolTip to the control.
            baseControl.SuperTip = superToolTip;
        }

        /// <summary>
        /// Each message-box wrapper below comes in a pair, one without an owner and one that passes
        /// an owner window to XtraMessageBox, and fixes the buttons and icon for its kind of
        /// prompt.
        /// </summary>
        public static void ShowError(string message, string caption)
        {
            XtraMessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public static void ShowError(IWin32Window owner, string message, string caption)
        {
            XtraMessageBox.Show(owner, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public static void ShowInformation(string message, string caption)
        {
            XtraMessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        public static void ShowInformation(IWin32Window owner, string message, string caption)
        {
            XtraMessageBox.Show(owner, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        public static void ShowWarning(string message, string caption)
        {
            XtraMessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        public static void ShowWarning(IWin32Window owner, string message, string caption)
        {
            XtraMessageBox.Show(owner, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Returns the button pressed, so the caller must check for OK before going on.
        /// </summary>
        public static DialogResult ShowWarningWithCancel(string message, string caption)
        {
            return XtraMessageBox.Show(message, caption, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);
        }

        public static DialogResult ShowWarningWithCancel(IWin32Window owner, string message, string caption)
        {
            return XtraMessageBox.Show(owner, message, caption, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// A Yes/No box whose default button the caller chooses.
        /// </summary>
        public static DialogResult AskQuestion(string message, string caption, MessageBoxDefaultButton defaultButton)
        {
            return XtraMessageBox.Show(message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, defaultButton);
        }

        public static DialogResult AskQuestion(IWin32Window owner, string message, string caption, MessageBoxDefaultButton defaultButton)
        {
            return XtraMessageBox.Show(owner, message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, defaultButton);
        }

        public static void SetVrsLanguage()
        {
            try
            {
                int vrsLCID;
                vrsLCID = Utilities.GetConfigParamInt(Utilities.VirtualRescanCategory, Utilities.c_VRSLanguageID, 0);

                // A missing or zero LCID leaves the current cultures as they are.
                if (vrsLCID > 0)
                {
                    // GetCultureInfo throws for an LCID that names no culture; the catch below
                    // logs it before any culture is changed.
                    CultureInfo vrsCulture = CultureInfo.GetCultureInfo(vrsLCID);
                    // Cached culture data is cleared before the switch, and both the UI culture
                    // and the formatting culture are set, but only for the calling thread.
                    CultureInfo.CurrentUICulture.ClearCachedData();
                    Thread.CurrentThread.CurrentUICulture = vrsCulture;
                    CultureInfo.CurrentCulture.ClearCachedData();
                    Thread.CurrentThread.CurrentCulture = vrsCulture;
                }
            }
            catch (Exception ex)
            {
                LogManager.GetInstance().Log("SetVrsLanguage()", ex);
            }
        }

        public static InstallationType GetInstallationType()
        {
            // The comparison is exact and case-sensitive against the enum names, so an empty,
            // unknown or differently cased value such as "server" falls through to Standalone.
            string installType = Utilities.GetConfigParamString(Utilities.VirtualRescanCategory, Utilities.c_InstallType);
            if (installType.Equals(InstallationType.Server.ToString()))
            {
                return InstallationType.Server;
            }

            if (installType.Equals(InstallationType.Workstation.ToString()))
            {
                return InstallationType.Workstation;
            }

            // Standalone
            return InstallationType.Standalone;
        }

        public static string SharedLocalFolder
        {
            get { return Utilities.GetConfigParamString(Utilities.VirtualRescanCategory, Utilities.c_SharedFolder); ; }
        }

        public static string InstallationDirectory
        {
            get { return Utilities.GetConfigParamString(Utilities.VirtualRescanCategory, Utilities.c_InstallDir); }
        }

        public static string ProfilesFolder
        {
            // An install directory of C:\App gives C:\App\bin\Profiles, while an empty install
            // directory gives the relative path bin\Profiles.
            get { return Path.Combine(InstallationDirectory, Path.Combine(c_bin, c_Profiles)); }
        }

        public static bool IsKCInstalled
        {
            // Returns only the cached flag, which stays false until KCInstalled has been called.
            get { return m_KCInstalled; }
        }

        public static bool VRSEliteDemoMode
        {
            // Any positive stored value counts as demo mode; the setter writes only 1 or 0.
            get { return Utilities.GetConfigParamInt(Utilities.CondorCategory, Utilities.c_VRSEliteDemo, 0) > 0; }
            set
            {
                int demoMode = value ? 1 : 0;
                Utilities.SetConfigParamInt(Utilities.CondorCategory, Utilities.c_VRSEliteDemo, demoMode);
            }
        }

        /// <summary>
        /// Removes one invalid character per pass until none is left, so "Scan:er/1" becomes
        /// "Scaner1". The ref argument is changed as well as returned.
        /// </summary>
        public static string RemoveInvalidFileNameChars(ref string scannerName)
        {
            char[] fileNameCharSet = System.IO.Path.GetInvalidFileNameChars();
            while (true)
            {
                int cur = scannerName.IndexOfAny(fileNameCharSet);
                if (cur < 0)
                {
                    break;
                }

                scannerName = scannerName.Remove(cur, 1);
            }

            return scannerName;
        }

        public static bool CheckVRSAccess(out bool disableAll, out bool disablePublish)
        {
            disableAll = false;
            disablePublish = false;

            // Relative path of the access file, used as a suffix under both application-data
            // folders.
            string VRSAccessFilePath = Path.Combine(c_Galtarix_VRS, c_VRSAccessFile);
            // current user's folder
            string userVRSAccessPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), VRSAccessFilePath);
            // any user's folder
            string commonVRSAccessPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), VRSAccessFilePath);

            // The per-user file wins over the all-users file; only one of them is ever read.
            if (File.Exists(userVRSAccessPath))
            {
                VRSAccessFilePath = userVRSAccessPath;
            }
            else if (File.Exists(commonVRSAccessPath))
            {
                VRSAccessFilePath = commonVRSAccessPath;
            }
            else
            {
                VRSAccessFilePath = null;
            }

            // With no file found, both out flags stay false.
            if (!string.IsNullOrEmpty(VRSAccessFilePath))
            {
                try
                {
                    using (XmlTextReader reader = new XmlTextReader(VRSAccessFilePath))
                    {
                        // Both resolvers are set to null, so loading does not fetch external
                        // resources such as DTDs.
                        reader.XmlResolver = null;
                        XmlDocument document = new XmlDocument();
                        document.XmlResolver = null;
                        document.Load(reader);
                        XmlNode member = document.SelectSingleNode(c_DisableAllAdmin);
                        if (member != null)
                        {
                            // Only the exact text "1" sets the flag; "true" or " 1" leave it
                            // false.
                            disableAll = member.InnerText.Equals("1");
                        }
                        // DisablePublish is read only when DisableAll is not set, so when
                        // disableAll is true, disablePublish stays false.
                        if (!disableAll)
                        {
                            member = document.SelectSingleNode(c_DisablePublish);
                            if (member != null)
                            {
                                disablePublish = member.InnerText.Equals("1");
                            }
                        }
                    }
                }
                catch (Exception exp)
                {
                    // A file that cannot be loaded is logged here and leaves both flags false.
                    LogManager.GetInstance().Log("CheckVRSAccess()", exp);
                }
            }

            // True when either restriction applies.
            return (disableAll || disablePublish);
        }

        public static bool KCInstalled()
        {
            // Reset first, so a missing key, a bad value or an exception below leaves the cached
            // flag false.
            m_KCInstalled = false;

            try
            {
                // Look for Galtarix Capture
                // try for 64 bit system
                string registryKey = Environment.GetEnvironmentVariable(c_ProgramFilesX86) != null ? c_regKeySoftware_Galtarix_AscentCapture_64bit : c_regKeySoftware_Galtarix_AscentCapture;
                // OpenSubKey returns null for a missing key, which leaves the flag false.
                using (RegistryKey registryParentKey = Registry.LocalMachine.OpenSubKey(registryKey))
                {
                    if (registryParentKey != null)
                    {
                        string propertyValue = registryParentKey.GetValue(c_kcCurrentVersion) as string;
                        if (! string.IsNullOrEmpty(propertyValue))
                        {
                            decimal majorVer;
                            string decimalStop = String.Intern(".");
                            char[] decimalSep = decimalStop.ToCharArray();
                            String[] ver = null;
                            // Splitting into at most two parts at the first dot keeps just the
                            // major number, so "11.0.0" gives 11 and counts as installed, while
                            // "0.5" gives 0 and does not.
                            ver = propertyValue.Split(decimalSep, 2);
                            String strMajorVer = ver.Length > 0 ? ver[0] : "0";
                            // A non-numeric major part fails TryParse and leaves the flag false.
                            m_KCInstalled = (decimal.TryParse(strMajorVer, out majorVer) && majorVer > 0);
                        }
                    }
                }

            }
            catch (Exception exp)
            {
                LogManager.GetInstance().Log("KCInstalled()", exp);
            }
            return m_KCInstalled;
        }

        public static bool IsVrsActive()
        {
            return ToolkitManager.VrsActive();
        }

        public static void WriteToEventLog(string eventSource, string eventMsg, EventLogEntryType eventType)
        {
            try
            {
                // Any exception while writing the entry, including one about the event source, is
                // logged instead of thrown.
                using (EventLog eventLog = new System.Diagnostics.EventLog())
                {
                    eventLog.Source = eventSource;
                    eventLog.WriteEntry(eventMsg, eventType);
                }
            }
            catch (Exception exp)
            {
                LogManager.GetInstance().Log("WriteToEventLog()", exp);
            }
        }
    }
}
