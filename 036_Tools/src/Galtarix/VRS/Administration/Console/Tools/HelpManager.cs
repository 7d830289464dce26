using System;
using System.Linq;
using System.Text;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Galtarix.VRS.Administration.Console.Tools.Properties;
using System.Globalization;

namespace Galtarix.VRS.Administration.Console.Tools
{
    /// <summary>
    /// Help about a certain GUI control
    /// </summary>
    public class HelpManager
    {
        #region Fields

        /// <summary>
        /// Holds the instance made by the most recent CreateInstance call; GetInstance throws until
        /// CreateInstance has run.
        /// </summary>
        private static HelpManager m_helpManager;
        private OEMResourceManager m_OEMResourceManager;

        [Flags]
        private enum AssocF : uint
        {
            None = 0,
            Init_NoRemapCLSID = 0x1,
            Init_ByExeName = 0x2,
            Open_ByExeName = 0x2,
            Init_DefaultToStar = 0x4,
            Init_DefaultToFolder = 0x8,
            NoUserSettings = 0x10,
            NoTruncate = 0x20,
            Verify = 0x40,
            RemapRunDll = 0x80,
            NoFixUps = 0x100,
            IgnoreBaseClass = 0x200,
            Init_IgnoreUnknown = 0x400,
            Init_FixedProgId = 0x800,
            IsProtocol = 0x1000,
            InitForFile = 0x2000,
        }

        private enum AssocStr
        {
            Command = 1,
            Executable,
            FriendlyDocName,
            FriendlyAppName,
            NoOpen,
            ShellNewValue,
            DDECommand,
            DDEIfExec,
            DDEApplication,
            DDETopic,
            InfoTip,
            QuickTip,
            TileInfo,
            ContentType,
            DefaultIcon,
            ShellExtension,
            DropTarget,
            DelegateExecute,
            SupportedUriProtocols,
            Max,
        }

        [DllImport("Shlwapi.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern uint AssocQueryString(
            AssocF flags,
            AssocStr str,
            string pszAssoc,
            string pszExtra,
            [Out] System.Text.StringBuilder pszOut,
            ref uint pcchOut);

        /// <summary>
        /// Two-pass query: the first call with a null buffer only reports the required length in
        /// characters, and the second fills a buffer of that size.
        /// </summary>
        private static String GetAssocQueryString(AssocStr association, String extension)
        {
            uint pcchOut = 0;
            uint S_FALSE = 1;
            // With no output buffer the call is expected to return S_FALSE (1) and set pcchOut;
            // any other result is treated as failure before a buffer is allocated.
            uint hr = AssocQueryString(AssocF.None, association, extension, null, null, ref pcchOut);

            if (hr != S_FALSE)
            {
                throw new InvalidOperationException("Could not determine associated string");
            }

            // pcchOut already counts the terminating null, so the builder capacity is large enough
            // for the second call.
            var pszOut = new System.Text.StringBuilder((int)pcchOut);

            hr = AssocQueryString(AssocF.None, association, extension, null, pszOut, ref pcchOut);

            // On the second call only S_OK (0) counts as success.
            if (0 != hr)
                throw new InvalidOperationException("Could not determine associated string");

            return pszOut.ToString();
        }

        # endregion Fields

        # region Public methods

        /// <summary>
        /// Each call replaces the shared instance, so callers holding an older instance keep using
        /// it while GetInstance returns the new one.
        /// </summary>
        public static HelpManager CreateInstance()
        {
            m_helpManager = new HelpManager();
            return m_helpManager;
        }

        public static HelpManager GetInstance()
        {
            if (m_helpManager == null)
            {
                throw new System.Exception(Resources.HelpManager_Error_NotInitialized);
            }
            return m_helpManager;
        }

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        public void Initialize(OEMResourceManager OEMResourceManager)
        {
            m_OEMResourceManager = OEMResourceManager;
        }


        /// <summary>
        /// Intentionally does nothing; present so callers can pair it with Initialize.
        /// </summary>
        public void Exit()
        {
        }

        /// <summary>
        ///  Resolves the Uri of the help file along with topic and sub topic for the specified HelpID.
        /// </summary>
        /// <param name="helpID"></param>
        /// <returns></returns>
        private string GetHelpFileUri(HelpID helpID)
        {
            //To store topic ID 
            string topicID = "0";

            //setting TopicID based on Help ID
            switch (helpID)
            {
                // Agent Configuration - Preferences tab
                case HelpID.PreferencesTab:
                    topicID = "25609";
                    break;

                // Agent Configuration - Exceptions tab
                case HelpID.ExceptionsTab:
                    topicID = "25610";
                    break;

                // Agent Configuration - Profiles tab
                case HelpID.ProfilesTab:
                    topicID = "25611";
                    break;

                // Agent Configuration - Auto Profile tab
                case HelpID.AutoProfileTab:
                    topicID = "25612";
                    break;

                // Agent Configuration - License tab
                case HelpID.LicenseTab:
                    topicID = "25613";
                    break;

                // Agent Configuration - Scanner Configuration tab
                case HelpID.ScannerConfigTab:
                    topicID = "25614";
                    break;

                // Scanner Configuration - Configure Sources.
                case HelpID.ConfigureSources:
                    topicID = "25621";
                    break;

                // Scanner Configuration - Sourced properties.
                case HelpID.SourceProperties:
                    topicID = "25624";
                    break;

                // Agent Configuration - Register tab
                case HelpID.RegisterTab:
                    topicID = "25615";
                    break;

                // Agent Configuration - Device Health tab
                case HelpID.DeviceHealthTab:
                    topicID = "25616";
                    break;

                // Agent Configuration - About tab
                case HelpID.AboutTab:
                    topicID = "25617";
                    break;

                // Help Tab - Index and Search
                case HelpID.HelpTabIndex:
                case HelpID.HelpTabSearch:
                case HelpID.RunFromCapture:
                    topicID = "25607";
                    break;

                // Unmapped ids still open the help file, with topic "0".
                default:
                    topicID = "0";
                    break;
            }
            // Culture lookup falls back from the full UI culture name to its parent, then to "en".
            // For example "de-AT" uses Help\VRS\de-AT if present, otherwise Help\VRS\de, otherwise
            // Help\VRS\en.
            string culture = "en";
            string path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            // helpRoot ends with a backslash, so the culture name is appended directly without a
            // separator.
            string helpRoot = String.Format("{0}\\Galtarix\\Vrs\\{1}", path, "Help\\VRS\\");
            if (Directory.Exists(helpRoot + CultureInfo.CurrentUICulture.Name))
            {
                culture = CultureInfo.CurrentUICulture.Name;
            }
            else if (Directory.Exists(helpRoot + CultureInfo.CurrentUICulture.Parent.Name))
            {
                culture = CultureInfo.CurrentUICulture.Parent.Name;
            }

            string helpFilePath = String.Format("{0}{1}\\Help.html", helpRoot, culture);

            //If help file does not exist throw exception
            if (!File.Exists(helpFilePath))
            {
                throw new FileNotFoundException(String.Format(Resources.Ex_FileDoesNotExist, helpFilePath));
            }

            //Create file Uri for Help file path
            UriBuilder uri = new UriBuilder(helpFilePath);
            // Forces a file scheme so the result is a file URI rather than a bare path; the topic
            // is then passed as the "cs" query value.
            uri.Scheme = "file";

            //Append the topic ID and return the Uri
            return String.Format("{0}?cs={1}", uri.Uri.ToString(), topicID);
        }

        /// <summary>
        /// Shows the help
        /// </summary>
        /// <param name="helpID">The id for which the screen is to be made visible</param>
        public void ShowHelp(HelpID helpID)
        {
            string help = GetHelpFileUri(helpID);

            // The help is opened with the program registered for .html files, passing the file URI
            // as its argument; this throws when no association exists.
            string associatedApplication = GetAssocQueryString(AssocStr.Executable, ".html");

            ProcessStartInfo helpStartInfo = new ProcessStartInfo(associatedApplication);
            helpStartInfo.WindowStyle = ProcessWindowStyle.Normal;
            helpStartInfo.Arguments = help;
            Process.Start(helpStartInfo);
        }

        [DllImport("shell32.dll")]
        public static extern long FindExecutable(
            string lpFile,
            string lpDirectory,
            System.Text.StringBuilder lpResult);

        public void ShowHelp(Control control, HelpID helpID)
        {
            ShowHelp(helpID);
        }

        /// <summary>
        /// Shows the help
        /// </summary>
        /// <param name="helpID">The id for which the screen is to be made visible</param>
        /// <param name="bookMark">The book mark to navgiate to.</param>
        public void ShowHelpWithBookmark(HelpID helpID, string bookMark)
        {
            string help = GetHelpFileUri(helpID);
            // help is the file URI with a "?cs=" query, not a plain path, so the query is removed
            // and the URI turned back into a local path before the file is checked.
            string helpPath = new Uri(help.Substring(0, help.IndexOf("?cs=", StringComparison.Ordinal))).LocalPath;
            if (!File.Exists(helpPath))
            {
                throw new FileNotFoundException(String.Format(Resources.Ex_FileDoesNotExist, helpPath));
            }

            Process helpProcess = new Process();
            StringBuilder pathToBrowser = new StringBuilder(1024);

            long rt = FindExecutable(help, string.Empty, pathToBrowser);
            //Read the description for FindExecutable
            if (rt >= 32)
            {
                string browser = pathToBrowser.ToString();
                //IE browser is kind of special. it support additional parameters to launch specific page for instance
                if (browser.ToLowerInvariant().Contains("iexplore.exe"))
                {
                    helpProcess.StartInfo.FileName = browser;
                    // The bookmark is appended directly to the help string and the whole value is
                    // quoted as a single argument.
                    helpProcess.StartInfo.Arguments = "\"" + help + bookMark + "\"";
                }
                else
                {
                    // Without a known browser the quoted file URI is started directly, leaving the
                    // choice of program to the shell; the bookmark is not passed on this path.
                    helpProcess.StartInfo.FileName = "\"file:///" + help + "\"";
                }
            }
            else
            {
                helpProcess.StartInfo.FileName = "\"file:///" + help + "\"";
            }
            helpProcess.Start();
        }
        #endregion
    }
}
