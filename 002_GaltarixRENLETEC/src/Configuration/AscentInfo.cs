using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Xml;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using System.Globalization;
using System.Threading;
using System.Text;
using System.Resources;

namespace Galtarix.RENLETEC.Configuration
{
#pragma warning disable 1591
    /// <summary>
    /// The methods in the AscentInfo class
    /// provide access to Ascent specific information: the server path, the
    /// local path, and the ACDist server.
    /// 
    /// This class is fully static, therefore you may call any of the methods
    /// without creating an AscentInfo object.
    /// 
    /// </summary>
    [Guid("0B9586CE-879C-4f03-A638-644AD82B09EF")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class AscentInfo : IAscentInfo
    {
        /// <summary>
        /// Root registry key below HKEY_CURRENT_USER.
        /// </summary>
        private static readonly String cm_strACHKCU =
            "Software\\Galtarix Image Products\\Ascent Capture";

        /// <summary>
        /// Root registry key below HKEY_LOCAL_MACHINE.
        /// </summary>
        private static readonly String cm_strACHKLM =
            "Software\\Galtarix Image Products\\Ascent Capture\\3.0";

        /// <summary>
        /// Name of the server path registry value.
        /// </summary>
        private static readonly String cm_strServerPath = "ServerPath";

        /// <summary>
        /// Name of the local path registry value.
        /// </summary>
        private static readonly String cm_strLocalPath = "LocalPath";

        /// <summary>
        /// Name of the station id registry value.
        /// </summary>
        private static readonly String cm_strStationID = "StationID";

        /// <summary>
        /// Name of the exe path registry value.
        /// </summary>
        private static readonly String cm_strExePath = "ExePath";

        /// <summary>
        /// Name of the install type registry value.
        /// </summary>
        private static readonly String cm_strInstallType = "InstallType";

        /// <summary>
        /// Name of registry setting
        /// </summary>
        private static readonly String cm_strlanguageKey = "CIName";

        /// <summary>
        /// Name of previous registry setting
        /// </summary>
        private static readonly String cm_strPreviousLanguageKey = "PreviousLanguage";

        private static readonly String cm_strDefaultOs = "defaultos";
        private static int sm_nInstanceID = 0;
        private static String sm_strServerPath = "";
        private static String sm_strLocalPath = "";
        private static String sm_strExePath = "";
        private static String sm_strStationIDRaw = "";
        private static String sm_strInstallType = "";
        private static Boolean sm_bEnableThreadUILanguage = true;

        /// <summary>
        /// Lock for the cached settings
        /// </summary>
        private static Object sm_oLock = new Object();

        /// <summary>
        /// Language
        /// </summary>
        private static Object sm_oAlterLock = new Object();

        /// <summary>
        /// caches
        /// </summary>
        private static Boolean sm_bLanguageInitialized = false;

        /// <summary>
        /// each pair is luid, Iso639Codes
        /// </summary>
        private static IDictionary<string, KeyValuePair<String, String>> sm_oLanguageCache =
            new Dictionary<string, KeyValuePair<string, string>>();

        /// <summary>
        /// folder for satellite dll is exists
        /// key is Iso639Codes
        /// </summary>
        private static IDictionary<string, Boolean> sm_SatelliteFolderExistCache =
            new Dictionary<string, Boolean>();

        /// <summary>
        /// Language display of current os, luid
        /// </summary>
        private static String sm_strOsLanguage = "";

        /// <summary>
        /// Selected UI language
        /// </summary>
        private static String sm_strLanguage = "";

        /// <summary>
        /// do we log milliseconds
        /// </summary>
        private static Boolean? sm_bMillisecondsLogging = null;


        /// <summary>
        /// Get file path of ShortPath
        /// </summary>
        /// <param name="strPath">File path.</param>
        /// <param name="strShortPath">ShortPath.</param>
        /// <param name="nShortPathLength">Length of shortpath buffer.</param>
        /// <returns>This method returns the length of the shortpath.
        /// If the function is unsuccessful, zero is returned.</returns>
        [DllImportAttribute("kernel32.dll", EntryPoint = "GetShortPathName", CharSet = CharSet.Auto)]
        private static extern int GetShortPathName(
            [MarshalAs(UnmanagedType.LPTStr)] string strPath,
            [MarshalAs(UnmanagedType.LPTStr)] StringBuilder strShortPath,
            int nShortPathLength);

        /// <summary>
        /// Determines the default LANGID for the current user.
        /// </summary>
        /// <returns>The return value is the LANGID for the default user UI.</returns>
        [DllImport("kernel32.dll", EntryPoint = "GetUserDefaultLCID", CharSet = CharSet.Auto)]
        private static extern int GetUserDefaultLCID();

        /// <summary>
        /// Determines the default UILanguage for the user.
        /// </summary>
        /// <returns>The return value is the LANGID for the default user UI.</returns>
        [DllImport("Kernel32.dll", EntryPoint = "GetUserDefaultUILanguage", CharSet = CharSet.Auto)]
        private static extern short GetUserDefaultUILanguage();

        /// <summary>
        /// This static read-only property will return the current server path.
        /// On Unicode systems, it returns a wide character string that contains
        /// the server path.
        /// </summary>
        /// <returns>Returns a string containing the server path. If the path contains Non-ASCII
        /// or non-Unicode characters, the string may not be displayed correctly.
        /// To get an accurate server path, use GetRegistry function in ACLib.dll </returns>
        public static String ServerPath
        {
            // Cached after the first non-empty read; an empty result is not cached, so every later
            // call reads the registry again until a path is found.
            get
            {
                if (String.IsNullOrEmpty(sm_strServerPath))
                {
                    lock (sm_oLock)
                    {
                        // The per-user value takes priority; the machine-wide value is only
                        // consulted when HKCU has no ServerPath or it is empty.
                        String strFilePath = GetRegistrySetting(cm_strServerPath, true);

                        if (String.IsNullOrEmpty(strFilePath))
                        {
                            strFilePath = GetRegistrySetting(cm_strServerPath);
                        }

                        if (!String.IsNullOrEmpty(strFilePath))
                        {
                            // The path is converted to its 8.3 short form, so callers receive the
                            // short form whenever the file system can supply one.
                            sm_strServerPath = GetShortPath(strFilePath);
                            // GetShortPath yields an empty string when the conversion fails, for
                            // example when the folder does not exist, so the long path read from
                            // the registry is kept instead.
                            if (String.IsNullOrEmpty(sm_strServerPath))
                            {
                                sm_strServerPath = strFilePath;
                            }
                        }
                    }
                }

                return sm_strServerPath;
            }
        }

        /// <summary>
        /// This static read-only property will return the current local path.
        /// On Unicode systems, it returns a wide character string that contains
        /// the local path.
        /// </summary>
        /// <returns>Returns a string containing the local path. If the path contains Non-ASCII
        /// or non-Unicode characters, the string may not be displayed correctly.
        /// To get an accurate local path, use GetRegistry function in ACLib.dll </returns>
        public static String LocalPath
        {
            // Unlike ServerPath, this reads only the machine-wide key and has no long-path
            // fallback: if the short-path conversion fails the cache stays empty and the registry
            // is read again on the next call.
            get
            {
                if (String.IsNullOrEmpty(sm_strLocalPath))
                {
                    lock (sm_oLock)
                    {
                        // A missing LocalPath value reaches GetShortPath as an empty string, which
                        // produces an empty result.
                        sm_strLocalPath = GetShortPath(GetRegistrySetting(cm_strLocalPath));
                    }
                }
                return sm_strLocalPath;
            }
        }

        /// <summary>
        /// This static read-only property will return the current Exe path.
        /// On Unicode systems, it returns a wide character string that contains
        /// the Exe path.
        /// </summary>
        /// <returns>Returns a string containing the exe path. If the path contains Non-ASCII
        /// or non-Unicode characters, the string may not be displayed correctly.
        /// To get an accurate Exe path, use GetRegistry function in ACLib.dll </returns>
        public static String ExePath
        {
            // Read from the machine-wide key on first use and then cached; it is not converted to
            // a short path. An empty registry value is re-read on every call.
            get
            {
                if (sm_strExePath.Length == 0)
                {
                    sm_strExePath = GetRegistrySetting(cm_strExePath);
                }
                return sm_strExePath;
            }
        }

        /// <summary>
        /// This static read-only property will return the station Id used
        /// to log onto the ACDist server.
        /// </summary>
        /// <returns>Returns a string containing the StationId.
        /// If the StationId contains Non-ASCII or non-Unicode characters,
        /// the string may not be displayed correctly.
        /// To get an accurate StationId path, use GetRegistry function in Aclib.dll
        /// </returns>
        /// <remarks>
        /// The station id may be appended with the session id and the instance ids.
        /// </remarks>
        public static String StationID
        {
            // Builds the name from the raw station id, then the session, then the instance suffix,
            // in that order. With raw id "SCAN01", session 2 and instance 3 the result is
            // "SCAN01:<Session> 2:<InstanceId> 3", where the bracketed labels come from localized
            // resources.
            get
            {
                String strStationID = StationIDRaw;
                Int32 nSessionID = 0;

                // The session id is read on a thread-pool thread, and this thread blocks until it
                // is set; the lambda writes the captured nSessionID before Set, so the value is
                // visible after WaitOne returns.
                EventWaitHandle oWaitHandle =
                    new EventWaitHandle(false, EventResetMode.ManualReset);
                ThreadPool.QueueUserWorkItem(obj =>
                    {
                        // get session Id using a temp thread to avoid
                        // having two method calls with temporary Process objects on stack
                        nSessionID = Process.GetCurrentProcess().SessionId;
                        oWaitHandle.Set();
                    });
                oWaitHandle.WaitOne();

                // Session 0 adds no suffix, so processes in session 0 report only the raw id plus
                // any instance suffix.
                if (nSessionID > 0)
                {
                    String strSession = ACLog.Properties.Resources.Session;
                    strStationID = String.Format(
                        "{0}:{1} {2}", strStationID, strSession, nSessionID.ToString());
                }

                Int32 instanceId = InstanceID;
                // An instance id of 0, the default, adds no suffix.
                if (instanceId > 0)
                {
                    String strInstance = ACLog.Properties.Resources.InstanceId;
                    strStationID = String.Format(
                        "{0}:{1} {2}", strStationID, strInstance, instanceId.ToString());
                }

                // When the decorated name is longer than 32 characters, both suffixes are dropped
                // and the raw id is returned unchanged; it is never shortened.
                if (strStationID.Length > 32)
                {
                    strStationID = StationIDRaw;
                }

                return strStationID;
            }
        }

        /// <summary>
        /// This static read-only property will return the station Id used
        /// to log onto the ACDist server.
        /// </summary>
        /// <returns>Returns a string containing the StationId.
        /// If the StationId contains Non-ASCII or non-Unicode characters,
        /// the string may not be displayed correctly.
        /// To get an accurate StationId path, use GetRegistry function in Aclib.dll
        /// </returns>
        /// <remarks>
        /// The station id does not include appended session id or the instance id
        /// </remarks>
        public static String StationIDRaw
        {
            // Read from the machine-wide StationID value and cached once it is non-empty;
            // SetSubKeyValue also refreshes this cache when StationID is written at the root key.
            get
            {
                if (sm_strStationIDRaw.Length == 0)
                {
                    lock (sm_oLock)
                    {
                        sm_strStationIDRaw = GetRegistrySetting(cm_strStationID);
                    }
                }
                return sm_strStationIDRaw;
            }
        }

        /// <summary>
        /// Instance ID of the executing application.
        /// This instance ID is used to distinguish between multiple
        /// executing instances of the same application.
        /// </summary>
        /// <returns>Returns an integer containing the instance ID.</returns>
        public static int InstanceID
        {
            get
            {
                // Reads and writes lock on the type object, not on sm_oLock, so instance id access
                // does not contend with the settings cache.
                lock (typeof(AscentInfo))
                {
                    return sm_nInstanceID;
                }
            }
            set
            {
                lock (typeof(AscentInfo))
                {
                    sm_nInstanceID = value;
                }
            }
        }

        /// <summary>
        /// Determines whether the installation is a standalone installation.
        /// </summary>
        /// <returns>Returns true if the install type is standalone</returns>
        public static bool IsStandalone()
        {
            // InstallType is read from the machine-wide key and cached only when non-empty.
            if (String.IsNullOrEmpty(sm_strInstallType))
            {
                lock (sm_oLock)
                {
                    sm_strInstallType = GetRegistrySetting(cm_strInstallType, false);
                }
            }

            // The comparison ignores case, so "Standalone" and "STANDALONE" both count; any other
            // value, including an empty one, gives false.
            return (sm_strInstallType.ToLowerInvariant().CompareTo("standalone") == 0);
        }



        #region FileVersion

        /// <summary>
        /// Get Product version
        /// </summary>
        /// <returns>Returns a string</returns>
        public static String ProductVersion
        {
            get
            {
                // Every version property reads absdb.dll from ExePath afresh; nothing is cached.
                FileVersionInfo oVerInfo = GetAbsdbFileVersionInfo();
                return oVerInfo.ProductVersion;
            }
        }

        /// <summary>
        /// Get File version
        /// </summary>
        /// <returns>Returns a string</returns>
        public static String FileVersion
        {
            get
            {
                FileVersionInfo oVerInfo = GetAbsdbFileVersionInfo();
                return oVerInfo.FileVersion;
            }
        }

        /// <summary>
        /// Get ProductVersionMajor
        /// </summary>
        /// <returns>Returns an integer</returns>        
        public static int ProductVersionMajor
        {
            get
            {
                FileVersionInfo oVerInfo = GetAbsdbFileVersionInfo();
                return oVerInfo.ProductMajorPart;
            }
        }

        /// <summary>
        /// Get ProductVersionMinor
        /// </summary>
        /// <returns>Returns an integer</returns>        
        public static int ProductVersionMinor
        {
            get
            {
                FileVersionInfo oVerInfo = GetAbsdbFileVersionInfo();
                return oVerInfo.ProductMinorPart;
            }
        }

        /// <summary>
        /// Get FileVersionMajor
        /// </summary>
        /// <returns>Returns an integer</returns>                  
        public static int FileVersionMajor
        {
            get
            {
                FileVersionInfo oVerInfo = GetAbsdbFileVersionInfo();
                return oVerInfo.FileMajorPart;
            }
        }

        /// <summary>
        /// Get FileVersionMinor
        /// </summary>
        /// <returns>Returns an integer</returns>                          
        public static int FileVersionMinor
        {
            get
            {
                FileVersionInfo oVerInfo = GetAbsdbFileVersionInfo();
                return oVerInfo.FileMinorPart;
            }
        }

        /// <summary>
        /// This method returns the version information of absdb.dll
        /// in the exe path.
        /// </summary>
        /// <returns>Returns an Object</returns>              
        public static FileVersionInfo GetFileVersionInfo()
        {
            return GetAbsdbFileVersionInfo();
        }

        #endregion FileVersion

        #region Registry

        /// <summary>
        /// This method reads the Ascent registry entry for a specified setting
        /// and returns the setting as a string.
        /// </summary>
        /// <param name="strSetting">Name of Ascent registry value.</param>
        /// <returns>Returns a string.</returns>
        public static String GetRegistrySetting(String strSetting)
        {
            // Defaults to the machine-wide key.
            return GetRegistrySetting(strSetting, false);
        }

        /// <summary>
        /// This method reads the Ascent registry entry for a specified setting
        /// and returns the setting as a string.
        /// </summary>
        /// <param name="strSetting">Name of Ascent registry value.</param>
        /// <param name="bCurrentUserKey">Specifying whether the HKCU
        /// (<c>true</c>) or HKLM (<c>false</c>) root registry key will be used.</param>
        /// <returns>Returns a string.</returns>
        public static String GetRegistrySetting(String strSetting, bool bCurrentUserKey)
        {
            String strDefaultValue = "";

            // The default is an empty string, so a missing value yields "" instead of null.
            Object oValue = GetRegistrySetting(strSetting, strDefaultValue, bCurrentUserKey);
            return oValue.ToString();
        }

        /// <summary>
        /// This methods returns the Ascent regsitry setting with a specified
        /// default value if the requested setting is not available.
        /// </summary>
        /// <param name="strSetting">The name of the requested Ascent regsitry setting.</param>
        /// <param name="oDefaultValue">The default value if the requested setting
        /// is not available.</param>
        /// <param name="bCurrentUserKey">Specifying whether the HKCU
        /// (<c>true</c>) or HKLM (<c>false</c>) root registry key will
        /// be used.</param>
        /// <returns>Returns a <c>object</c> containing the requested registry setting.</returns>
        public static Object GetRegistrySetting(String strSetting, Object oDefaultValue,
            bool bCurrentUserKey)
        {
            String strSubKey = null;
            // A null sub key makes OpenAscentSubKey use the product root key itself.
            return GetSubKeyValue(strSubKey, strSetting, oDefaultValue, bCurrentUserKey);
        }

        /// <summary>
        /// This methods sets an Ascent regsitry value
        /// </summary>
        /// <param name="strSetting">The name of the regsitry value</param>
        /// <param name="oValue">The registry value.</param>
        /// <param name="bCurrentUserKey">Specifying whether the HKCU
        /// (<c>true</c>) or HKLM (<c>false</c>) root registry key will
        /// be used.</param>
        public static void SetRegistrySetting(String strSetting, Object oValue,
            bool bCurrentUserKey = false)
        {
            String strSubKey = null;
            SetSubKeyValue(strSubKey, strSetting, oValue, bCurrentUserKey);
        }
        #endregion Registry

        #region Subkey

        /// <summary>
        /// This methods returns the value stored in the
        /// registry setting.
        /// </summary>
        /// <param name="strSubKey">The name of the registry sub key</param>
        /// <param name="strValueName">The name of the registry value</param>
        /// <returns>Returns a <c>Object</c> containing registry value.</returns>
        public static Object GetSubKeyValue(String strSubKey, String strValueName)
        {
            bool bCurrentUserKey = false;

            return GetSubKeyValue(strSubKey, strValueName, bCurrentUserKey);
        }

        /// <summary>
        /// This methods returns the value stored in the
        /// registry setting.
        /// </summary>
        /// <param name="strSubKey">The name of the registry sub key</param>
        /// <param name="strValueName">The name of the registry value</param>
        /// <param name="bCurrentUserKey">Specifying whether the HKCU
        /// (<c>true</c>) or HKLM (<c>false</c>) root registry key will
        /// be used.</param>
        /// <returns>Returns a <c>Object</c> containing registry value.</returns>
        public static Object GetSubKeyValue(String strSubKey, String strValueName,
            bool bCurrentUserKey)
        {
            Object oDefaultValue = null;

            return GetSubKeyValue(strSubKey, strValueName, oDefaultValue, bCurrentUserKey);
        }

        /// <summary>
        /// This methods returns the value stored in the
        /// registry setting.
        /// </summary>
        /// <param name="strSubKey">The name of the registry sub key</param>
        /// <param name="strValueName">The name of the registry value</param>
        /// <param name="oDefaultValue">The default value if the requested setting
        /// is not available.</param>
        /// <param name="bCurrentUserKey">Specifying whether the HKCU
        /// (<c>true</c>) or HKLM (<c>false</c>) root registry key will
        /// be used.</param>
        /// <returns>Returns a <c>Object</c> containing registry value.</returns>
        public static Object GetSubKeyValue(String strSubKey, String strValueName,
            Object oDefaultValue, bool bCurrentUserKey)
        {
            // The key is opened read-only; when the key does not exist the supplied default is
            // returned.
            RegistryKey oSubKey = null;
            Object oValue = oDefaultValue;

            try
            {
                bool bWriteable = false;
                oSubKey = OpenAscentSubKey(strSubKey, bCurrentUserKey, bWriteable);

                if (oSubKey != null)
                {
                    // GetValue returns the stored object as-is, so a DWORD comes back as an int
                    // and a multi-string as a string array.
                    oValue = oSubKey.GetValue(strValueName, oDefaultValue);
                }
            }
            finally
            {
                // The key is closed even when GetValue throws.
                if (oSubKey != null)
                {
                    oSubKey.Close();
                    oSubKey = null;
                }
            }

            return oValue;
        }

        /// <summary>
        /// This methods sets the value of the registry value.
        /// </summary>
        /// <param name="strSubKey">The name of the registry sub key</param>
        /// <param name="strValueName">The name of the registry value</param>
        /// <param name="oValue">The value of the registry value</param>
        public static void SetSubKeyValue(String strSubKey, String strValueName, Object oValue)
        {
            // Defaults to the machine-wide key.
            bool bCurrentUserKey = false;

            SetSubKeyValue(strSubKey, strValueName, oValue, bCurrentUserKey);
        }

        /// <summary>
        /// This methods sets the value of the registry value.
        /// </summary>
        /// <param name="strSubKey">The name of the registry sub key</param>
        /// <param name="strValueName">The name of the registry value</param>
        /// <param name="oValue">The value of the registry value</param>
        /// <param name="bCurrentUserKey">Specifying whether the HKCU
        /// (<c>true</c>) or HKLM (<c>false</c>) root registry key will
        /// be used.</param>
        public static void SetSubKeyValue(String strSubKey, String strValueName,
            Object oValue, bool bCurrentUserKey)
        {
            // The key is opened writable and created if missing, so writing to a new sub key also
            // creates that sub key.
            RegistryKey oSubKey = null;

            try
            {
                bool bWriteable = true;
                oSubKey = OpenAscentSubKey(strSubKey, bCurrentUserKey, bWriteable);
                oSubKey.SetValue(strValueName, oValue);
            }
            finally
            {
                if (oSubKey != null)
                {
                    oSubKey.Close();
                    oSubKey = null;
                }
            }

            // The in-memory caches are updated only for values written at the root key; a value
            // with the same name in a sub key leaves the caches unchanged.
            if (strSubKey == null)
            {
                // Value names are matched case-insensitively, as registry value names are.
                String strValue = strValueName.ToLower();
                if (strValue.Equals(cm_strServerPath.ToLower()))
                {
                    // The cache receives the value exactly as written, so ServerPath and LocalPath
                    // return the long form until the process restarts, not the short form a fresh
                    // read would produce.
                    sm_strServerPath = oValue.ToString();
                }
                else if (strValue.Equals(cm_strStationID.ToLower()))
                {
                    sm_strStationIDRaw = oValue.ToString();
                }
                else if (strValue.Equals(cm_strLocalPath.ToLower()))
                {
                    sm_strLocalPath = oValue.ToString();
                }
                else if (strValue.Equals(cm_strExePath.ToLower()))
                {
                    sm_strExePath = oValue.ToString();
                }
            }
        }
        #endregion Subkey

        #region AscentHKLM

        /// <summary>
        /// AscentInfo.AscentHKLM.
        /// </summary>
        public static String AscentHKLM
        {
            // The path is relative, so callers must combine it with Registry.LocalMachine
            // themselves.
            get
            {
                // We need to return a string without the actual HKLM part.
                return cm_strACHKLM;
            }
        }

        /// <summary>
        /// AscentInfo.AscentHKCU.
        /// </summary>
        public static String AscentHKCU
        {
            // Unlike the HKLM path, this carries no version sub key.
            get
            {
                // We need to return a string without the actual HKCU part.
                return cm_strACHKCU;
            }
        }
        #endregion AscentHKLM

        #region Language

        /// <summary>
        /// Get Language Culture Information name from registry
        /// </summary>
        /// <returns>return Language Culture Information name.</returns>
        public static String GetCultureInfoName()
        {
            // Resolves the UI culture name once per process and caches it. Order of preference:
            // the per-user setting, the machine setting, the machine PreviousLanguage mapped to an
            // installed pack, then the OS UI language, then "en-US".
            string strLanguage;

            if (!string.IsNullOrEmpty(sm_strLanguage))
            {
                return sm_strLanguage;
            }

            if (string.IsNullOrEmpty(sm_strLanguage))
            {
                // Holds a separate lock because RefreshLanguagesCache, called inside, takes
                // sm_oLock.
                lock (sm_oAlterLock)
                {
                    strLanguage = null;
                    bool bUseHkeyCurrentUser = true;

                    EventWaitHandle oWaitHandle =
                        new EventWaitHandle(false, EventResetMode.ManualReset);
                    // The per-user read is first tried on a pool thread, with any exception
                    // swallowed; if it yields nothing it is tried again below on the calling
                    // thread, where an exception does propagate.
                    ThreadPool.QueueUserWorkItem(obj =>
                    {
                        try
                        {
                            strLanguage = ((string)
                                GetRegistrySetting(cm_strlanguageKey, string.Empty, bUseHkeyCurrentUser));
                        }
                        catch (Exception)
                        {
                        }
                        oWaitHandle.Set();
                    });
                    oWaitHandle.WaitOne();

                    // get language from registry
                    if (string.IsNullOrEmpty(strLanguage))
                    {
                        strLanguage = ((string)
                            GetRegistrySetting(cm_strlanguageKey, string.Empty, bUseHkeyCurrentUser));
                    }

                    if (string.IsNullOrEmpty(strLanguage))
                    {
                        // The machine-wide value is consulted only when the per-user one is
                        // missing or empty.
                        strLanguage = ((string)
                            GetRegistrySetting(cm_strlanguageKey, string.Empty, !bUseHkeyCurrentUser));
                    }

                    if (string.IsNullOrEmpty(strLanguage))
                    {
                        // A language saved by a previous installation may be a bare code such as
                        // "de"; it is mapped to an installed pack such as "de-DE" when one
                        // matches.
                        strLanguage = ((string)
                            GetRegistrySetting(cm_strPreviousLanguageKey, string.Empty, !bUseHkeyCurrentUser));
                        if (!string.IsNullOrEmpty(strLanguage))
                        {
                            RefreshLanguagesCache();
                            strLanguage = SelectBestLanguageFromPreviousLanguage(strLanguage);
                        }
                    }

                    if (!string.IsNullOrEmpty(strLanguage))
                    {
                        // English needs no satellite folder or language file, so it is accepted
                        // without consulting the language cache.
                        if (("en".Equals(strLanguage, StringComparison.OrdinalIgnoreCase))
                            || ("en-US".Equals(strLanguage, StringComparison.OrdinalIgnoreCase)))
                        {
                            sm_strLanguage = "en-US";
                            return sm_strLanguage;
                        }
                    }

                    // The cache must be loaded before the satellite-folder and language-file
                    // checks that follow.
                    RefreshLanguagesCache();

                    // check from registry
                    if ((!string.IsNullOrEmpty(strLanguage))
                        && (!cm_strDefaultOs.Equals(strLanguage, StringComparison.OrdinalIgnoreCase)))
                    {
                        // An explicit language is kept only when both a satellite folder and a
                        // Languages\*.xml file declaring that id exist; otherwise it falls through
                        // to the OS language.
                        if (IsSatelliteFolderExist(strLanguage.Trim())
                            && !string.IsNullOrEmpty(GetLanguageFlagFileName(strLanguage)))
                        {
                            sm_strLanguage = strLanguage.Trim();
                            return sm_strLanguage;
                        }

                        strLanguage = "";
                    }

                    // check from os
                    if ((string.IsNullOrEmpty(strLanguage))
                        || (cm_strDefaultOs.Equals(strLanguage, StringComparison.OrdinalIgnoreCase)))
                    {
                        RefreshOsLanguageCache();
                        strLanguage = sm_strOsLanguage;
                    }

                    // Even the OS choice is checked again; for "en-US" both checks pass because
                    // the cache is seeded with English.
                    if (!IsSatelliteFolderExist(strLanguage) || string.IsNullOrEmpty(GetLanguageFlagFileName(strLanguage)))
                    {
                        strLanguage = "en-US";
                    }

                    sm_strLanguage = strLanguage.Trim();
                }
            }
            else
            {
                return sm_strLanguage;
            }

            return strLanguage;
        }

        /// <summary>
        /// Set Thread UI Language 
        /// </summary>
        /// <param name="oThread">Thread which need to set Thread UI language.</param>
        public static void SetThreadUILanguage(Thread oThread)
        {
            if (!EnableThreadUILanguage)
            {
                return;
            }

            // The thread's culture is replaced only when the resolved name differs; an unknown
            // culture name throws ArgumentException, which leaves the old culture in place.
            String strOldCulture = oThread.CurrentUICulture.Name;
            String strNewCulture = GetCultureInfoName();

            try
            {
                if (!string.IsNullOrEmpty(strNewCulture) && !strOldCulture.Equals(strNewCulture))
                {
                    CultureInfo tempCultureInfo = new CultureInfo(strNewCulture, true);
                    oThread.CurrentUICulture = tempCultureInfo;
                }
            }
            catch (ArgumentException)
            {
            }
        }

        /// <summary>
        /// Get Available Languages
        /// </summary>
        /// <returns>The XML of languages</returns>
        public static List<String> GetAvailableLanguages()
        {
            // The first entry is always the "defaultos" choice, followed by the installed
            // languages sorted by display name.
            List<String> oLanguages = new List<String>();
            string strCurLanguage = GetCultureInfoName();

            CultureInfo tempCultureInfo = new CultureInfo(strCurLanguage);

            ResourceManager resIDS = ACLog.Properties.Resources.ResourceManager;
            string strDefaultOsName = string.Empty;
            strDefaultOsName = resIDS.GetString("IDS_LANG_WINDOWS_DISPLAY", tempCultureInfo);
            
            // Falls back to an English label when the resource is empty or blank.
            if (string.IsNullOrEmpty(strDefaultOsName) || "".Equals(strDefaultOsName.Trim()))
            {
                strDefaultOsName = "&lt;Windows display language&gt;";
            }
            else
            {
                // Angle brackets are added when missing and then escaped as &lt; and &gt;, because
                // the text is embedded in XML.
                if (!strDefaultOsName.StartsWith("<"))
                {
                    strDefaultOsName = "<" + strDefaultOsName;
                }

                if (!strDefaultOsName.EndsWith(">"))
                {
                    strDefaultOsName += ">";
                }

                strDefaultOsName = strDefaultOsName.Replace("<", "&lt;");
                strDefaultOsName = strDefaultOsName.Replace(">", "&gt;");
            }

            oLanguages.Add(string.Format(
                "<?xml version=\"1.0\" encoding=\"utf-16\"?>\r\n"
                + "<Language id=\"{0}\">{1}</Language>",
                cm_strDefaultOs,
                strDefaultOsName));

            // Sorted case-insensitively with the rules of the current UI culture, so the order
            // follows that language.
            StringComparer oStringComparer = StringComparer.Create(tempCultureInfo, true);
            SortedDictionary<string, string> oTempDictionary = new SortedDictionary<string, string>(oStringComparer);
            // English is seeded first, so a language file whose display name is "English" is
            // skipped: keys are unique by display name.
            oTempDictionary.Add("English", string.Format(
                "<?xml version=\"1.0\" encoding=\"utf-16\"?>\r\n"
                + "<Language id=\"{0}\">{1}</Language>",
                "en-US",
                "English"));

            RefreshLanguagesCache();

            foreach (KeyValuePair<string, string> languagePair in sm_oLanguageCache.Values)
            {
                // Only languages whose satellite folder exists are listed; when two files share a
                // display name, the first one enumerated wins.
                if (!oTempDictionary.ContainsKey(languagePair.Value) && sm_SatelliteFolderExistCache[languagePair.Key])
                {
                    oTempDictionary.Add(languagePair.Value, string.Format(
                   "<?xml version=\"1.0\" encoding=\"utf-16\"?>\r\n"
                   + "<Language id=\"{0}\">{1}</Language>",
                   languagePair.Key,
                   languagePair.Value));
                }
            }

            oLanguages.AddRange(oTempDictionary.Values);

            return oLanguages;
        }

        /// <summary>
        /// Indicate whether to change the Thread UI language or not
        /// </summary>
        public static Boolean EnableThreadUILanguage
        {
            get { return sm_bEnableThreadUILanguage; }
            set { sm_bEnableThreadUILanguage = value; }
        }

        /// <summary>
        /// Find Language Pack Path By language id
        /// </summary>
        /// <param name="strLanguageId">language id</param>
        /// <returns> Return Language Pack Path If found; otherwise empty string.</returns>
        public static String FindLanguagePackPath(String strLanguageId)
        {
            return FindLanguagePackPath(new CultureInfo(strLanguageId, true));
        }

        /// <summary>
        /// Find Language Pack Path By language id
        /// </summary>
        /// <param name="oCultureInfo">Language Culture</param>
        /// <returns> find Language Pack Path If found; otherwise empty string.</returns>
        public static String FindLanguagePackPath(CultureInfo oCultureInfo)
        {
            // Round-tripping through the LCID normalizes the name, for example converting a
            // custom-cased name to its canonical form.
            CultureInfo oFindCultureInfo = new CultureInfo(oCultureInfo.LCID);

            // English and the invariant culture have no language pack, so they return an empty
            // string.
            if ("".Equals(oFindCultureInfo.Name) || oFindCultureInfo.Name.StartsWith("en"))
            {
                return "";
            }

            // Walks from the specific culture to its parents, for example "fr-CA", then "fr"; the
            // loop stops at the invariant culture, whose Name is empty.
            do
            {
                string strPath = string.Format("{0}\\{1}", ExePath, oFindCultureInfo.Name);
                if (Directory.Exists(strPath))
                {
                    return oFindCultureInfo.Name;
                }
                oFindCultureInfo = oFindCultureInfo.Parent;
            }
            while (!string.IsNullOrEmpty(oFindCultureInfo.Name));

            return "";
        }

        #endregion Language

        /// <summary>
        /// Get productversion servicepack
        /// </summary>
        public static Int32 ServicePack
        {
            get
            {
                String strProductVersion = GetAbsdbFileVersionInfo().ProductVersion;
                DorvolinVersion oProductVersion = new DorvolinVersion(strProductVersion);
                return oProductVersion.ServicePack;
            }
        }

        #region IAscentInfo

        /// <summary>
        /// ServerPath backing
        /// </summary>
        string IAscentInfo.ServerPath
        {
            get
            {
                return ServerPath;
            }
        }

        /// <summary>
        /// LocalPath backing
        /// </summary>
        string IAscentInfo.LocalPath
        {
            get
            {
                return LocalPath;
            }
        }

        /// <summary>
        /// StationID backing
        /// </summary>
        string IAscentInfo.StationID
        {
            get
            {
                return StationID;
            }
        }

        /// <summary>
        /// StationIDRaw backing
        /// </summary>
        string IAscentInfo.StationIDRaw
        {
            get
            {
                return StationIDRaw;
            }
        }

        /// <summary>
        /// ExePath backing
        /// </summary>
        string IAscentInfo.ExePath
        {
            get
            {
                return ExePath;
            }
        }

        /// <summary>
        /// IsStandalone backing
        /// </summary>
        bool IAscentInfo.IsStandalone()
        {
            return IsStandalone();
        }

        /// <summary>
        /// InstanceID backing
        /// </summary>
        int IAscentInfo.InstanceID
        {
            get
            {
                return InstanceID;
            }
            set
            {
                InstanceID = value;
            }
        }

        /// <summary>
        /// ProductVersion backing
        /// </summary>
        string IAscentInfo.ProductVersion
        {
            get
            {
                return ProductVersion;
            }
        }

        /// <summary>
        /// FileVersion backing
        /// </summary>
        string IAscentInfo.FileVersion
        {
            get
            {
                return FileVersion;
            }
        }

        /// <summary>
        /// ProductVersionMajor backing
        /// </summary>
        int IAscentInfo.ProductVersionMajor
        {
            get
            {
                return ProductVersionMajor;
            }
        }

        /// <summary>
        /// ProductVersionMinor backing
        /// </summary>
        int IAscentInfo.ProductVersionMinor
        {
            get
            {
                return ProductVersionMinor;
            }
        }

        /// <summary>
        /// FileVersionMajor backing
        /// </summary>
        int IAscentInfo.FileVersionMajor
        {
            get
            {
                return FileVersionMajor;
            }
        }

        /// <summary>
        /// FileVersionMinor backing
        /// </summary>
        int IAscentInfo.FileVersionMinor
        {
            get
            {
                return FileVersionMinor;
            }
        }

        /// <summary>
        /// AscentHKLM backing
        /// </summary>
        string IAscentInfo.AscentHKLM
        {
            get
            {
                return AscentHKLM;
            }
        }

        /// <summary>
        /// AscentHKCU backing
        /// </summary>
        string IAscentInfo.AscentHKCU
        {
            get
            {
                return AscentHKCU;
            }
        }

        /// <summary>
        /// GetRegistrySetting backing
        /// </summary>
        Object IAscentInfo.GetRegistrySetting(String strSetting, Object oDefaultValue,
            bool bCurrentUserKey)
        {
            return GetRegistrySetting(strSetting, oDefaultValue, bCurrentUserKey);
        }

        /// <summary>
        /// SetRegistrySetting backing
        /// </summary>
        void IAscentInfo.SetRegistrySetting(String strSetting, Object oValue,
            bool bCurrentUserKey)
        {
            SetRegistrySetting(strSetting, oValue, bCurrentUserKey);
        }

        /// <summary>
        /// GetSubKeyValue backing
        /// </summary>
        Object IAscentInfo.GetSubKeyValue(String strSubKey, String strValueName,
            Object oDefaultValue, bool bCurrentUserKey)
        {
            return GetSubKeyValue(strSubKey, strValueName,
                oDefaultValue, bCurrentUserKey);
        }

        /// <summary>
        /// SetSubKeyValue backing
        /// </summary>
        void IAscentInfo.SetSubKeyValue(String strSubKey, String strValueName,
            Object oValue, bool bCurrentUserKey)
        {
            SetSubKeyValue(strSubKey, strValueName, oValue, bCurrentUserKey);
        }

        /// <summary>
        /// GetRegistrySetting, string version.
        /// </summary>
        string IAscentInfo.GetRegistrySettingString(String strSetting,
            String strDefaultValue, bool bCurrentUserKey)
        {
            Object oValue = GetRegistrySetting(strSetting, strDefaultValue, bCurrentUserKey);
            return oValue.ToString();
        }

        /// <summary>
        /// SetRegistrySetting, string version.
        /// </summary>
        void IAscentInfo.SetRegistrySettingString(
            String strSetting, String strValue, bool bCurrentUserKey)
        {
            SetRegistrySetting(strSetting, strValue, bCurrentUserKey);
        }

        /// <summary>
        /// GetSubKeyValue, string version.
        /// </summary>
        string IAscentInfo.GetSubKeyValueString(String strSubKey, String strValueName,
            String strDefaultValue, bool bCurrentUserKey)
        {
            Object oValue = GetSubKeyValue(strSubKey, strValueName, strDefaultValue, bCurrentUserKey);
            return oValue.ToString();
        }

        /// <summary>
        /// SetSubKeyValue, string version.
        /// </summary>
        void IAscentInfo.SetSubKeyValueString(String strSubKey, String strValueName,
            String strValue, bool bCurrentUserKey)
        {
            SetSubKeyValue(strSubKey, strValueName, strValue, bCurrentUserKey);
        }

        /// <summary>
        /// Languageorigin.
        /// </summary>
        string IAscentInfo.CultureInfoName
        {
            get { return GetCultureInfoName(); }
        }

        /// <summary>
        /// Languageorigin, AvailableLanguages.
        /// </summary>
        string[] IAscentInfo.AvailableLanguages()
        {
            return GetAvailableLanguages().ToArray();
        }

        /// <summary>
        /// Languageorigin, EnableThreadUILanguage.
        /// </summary>
        bool IAscentInfo.EnableThreadUILanguage
        {
            get { return EnableThreadUILanguage; }
            set { EnableThreadUILanguage = value; }
        }

        /// <summary>
        /// Languageorigin, ServicePack.
        /// </summary>
        int IAscentInfo.ServicePack
        {
            get { return ServicePack; }
        }
        #endregion IAscentInfo

        #region private methods


        /// <summary>
        /// MillisecondsLogging for all logging
        /// </summary>
        public static bool MillisecondsLogging
        {
            get
            {
                if (!sm_bMillisecondsLogging.HasValue)
                {
                    // Set to false before the file is read, so a missing file or missing attribute
                    // caches false; if Load throws, the false value has already been stored and is
                    // kept.
                    sm_bMillisecondsLogging = false;
                    String strAscentConfigPath = Path.Combine(ServerPath, "Config", "ACConfig.xml");

                    if (File.Exists(strAscentConfigPath))
                    {
                        XmlDocument oAscentConfigDoc = new XmlDocument();
                        oAscentConfigDoc.Load(strAscentConfigPath);
                        XmlElement oRootElement = oAscentConfigDoc.DocumentElement;

                        if (oRootElement != null)
                        {
                            XmlNode oNode = oRootElement.SelectSingleNode("Logging/@EnableMilliseconds");
                            if (oNode != null)
                            {
                                // Only the exact value "1", after trimming, turns millisecond
                                // logging on.
                                sm_bMillisecondsLogging = oNode.Value.Trim().CompareTo("1") == 0;
                            }
                        }
                    }
                }

                return sm_bMillisecondsLogging.Value;
            }
        }

        /// <summary>
        /// Get file version info of absdb.dll
        /// </summary>
        /// <returns>file version info of absdb.dll</returns>
        private static FileVersionInfo GetAbsdbFileVersionInfo()
        {
            // If ExePath is empty this resolves relative to the current directory.
            string appdbPath = Path.Combine(ExePath, "absdb.dll");
            return FileVersionInfo.GetVersionInfo(appdbPath);
        }

        /// <summary>
        /// Opens the capture registry sub key.
        /// </summary>
        /// <param name="strSubKey">The registry sub key.</param>
        /// <param name="bCurrentUserKey">If true opens the sub key below the root user
        /// registry key (HKEY_CURRENT_USER), otherwise below the root machine
        /// registry key (HKEY_LOCAL_MACHINE).</param>
        /// <param name="bWriteable">true if the sub key is being opened to make changes to the subkeyes,
        /// false otherwise.</param>
        /// <returns>Returns a <c>RegistryKey</c> object representing the key
        /// or <c>null</c> if the subkey was not found.</returns>
        private static RegistryKey OpenAscentSubKey(String strSubKey, bool bCurrentUserKey,
            bool bWriteable)
        {
            // Leading and trailing backslashes and spaces are removed so that the join below
            // produces a single separator.
            if (strSubKey != null && strSubKey.Length > 0)
            {
                char[] charToTrim = { '\\', ' ' };
                strSubKey = strSubKey.Trim(charToTrim);
            }

            RegistryKey oRegKey = null;
            if (bCurrentUserKey)
            {
                // A null or empty sub key leaves a trailing backslash, which opens the root
                // product key itself.
                string strSubKeyPath = string.Format(
                    "{0}\\{1}", cm_strACHKCU, strSubKey);
                oRegKey = Registry.CurrentUser.OpenSubKey(strSubKeyPath, bWriteable);
                // Only writers create missing keys; readers get null back.
                if (bWriteable && oRegKey == null)
                {
                    oRegKey = Registry.CurrentUser.CreateSubKey(strSubKeyPath);
                }
            }
            else
            {
                string strSubKeyPath = string.Format(
                   "{0}\\{1}", cm_strACHKLM, strSubKey);
                oRegKey = Registry.LocalMachine.OpenSubKey(strSubKeyPath, bWriteable);
                if (bWriteable && oRegKey == null)
                {
                    oRegKey = Registry.LocalMachine.CreateSubKey(strSubKeyPath);
                }
            }
            return oRegKey;
        }

        /// <summary>
        /// convert file path to short path
        /// </summary>
        /// <param name="strPath">file path</param>
        /// <returns>Return file short path</returns>
        private static String GetShortPath(String strPath)
        {
            // The buffer holds 1024 characters. GetShortPathName returns 0 and leaves the buffer
            // empty when the path does not exist, so the result is then an empty string.
            StringBuilder strShortPath = new StringBuilder(1024);
            try
            {
                GetShortPathName(strPath, strShortPath, strShortPath.Capacity);
            }
            catch (TypeLoadException)
            {
                // No kernel32 (Mono off Windows): there are no short names, so an existing path
                // is its own short form and a missing one gives an empty string, as above.
                return (File.Exists(strPath) || Directory.Exists(strPath)) ? strPath : "";
            }
            return strShortPath.ToString();
        }

        /// <summary>
        /// satellite folder of the language exists or not
        /// </summary>
        /// <param name="strLanguage">language Iso639Codes</param>
        /// <returns>true exist; false otherwise</returns>
        private static Boolean IsSatelliteFolderExist(String strLanguage)
        {
            try
            {
                // Unknown culture names count as having no satellite folder.
                return IsSatelliteFolderExist(new CultureInfo(strLanguage));
            }
            catch (CultureNotFoundException)
            {
                return false;
            }
        }

        /// <summary>
        /// satellite folder of the language exists or not
        /// </summary>
        /// <param name="oLanguage">language culture</param>
        /// <returns>true exist; false otherwise</returns>
        private static Boolean IsSatelliteFolderExist(CultureInfo oLanguage)
        {
            // The cache is only read here; entries are added by RefreshLanguagesCache.
            CultureInfo oFindCultureInfo = new CultureInfo(oLanguage.LCID);

            if (sm_SatelliteFolderExistCache.ContainsKey(oFindCultureInfo.Name))
            {
                return sm_SatelliteFolderExistCache[oFindCultureInfo.Name];
            }

            // Checks ExePath\<name> and then each parent culture, for example "pt-BR", then "pt".
            do
            {
                string strPath = string.Format("{0}\\{1}", ExePath, oFindCultureInfo.Name);
                if (Directory.Exists(strPath))
                {
                    return true;
                }
                oFindCultureInfo = oFindCultureInfo.Parent;
            }
            while (!string.IsNullOrEmpty(oFindCultureInfo.Name));

            return false;
        }

        /// <summary>
        /// Refresh lanaguages cache
        /// </summary>
        private static void RefreshLanguagesCache()
        {
            // Runs once per process: a double-checked flag under sm_oLock, set only after every
            // file has been scanned.
            if (sm_bLanguageInitialized)
            {
                return;
            }

            if (!sm_bLanguageInitialized)
            {
                lock (sm_oLock)
                {
                    if (!sm_bLanguageInitialized)
                    {
                        // English is treated as always installed, so it passes the
                        // satellite-folder check without a folder on disk.
                        sm_SatelliteFolderExistCache.Add("en", true);
                        sm_SatelliteFolderExistCache.Add("en-US", true);

                        String strLanguagePath = string.Format("{0}\\Languages", ExePath);

                        if (Directory.Exists(strLanguagePath))
                        {
                            XmlNamespaceManager oManager = null;

                            // The cache is keyed by the language file path; each value is the pair
                            // (language id, display name).
                            foreach (string file in Directory.GetFiles(strLanguagePath, "*.xml"))
                            {
                                // A file that fails to load or parse is skipped without aborting
                                // the scan.
                                try
                                {
                                    if (sm_oLanguageCache.ContainsKey(file))
                                    {
                                        continue;
                                    }

                                    XmlDocument oConfigDoc = new XmlDocument();
                                    oConfigDoc.Load(file);
                                    XmlElement oRootElement = oConfigDoc.DocumentElement;

                                    if (oRootElement == null)
                                    {
                                        continue;
                                    }

                                    //'Add the namespace to the NameTable.
                                    oManager = new XmlNamespaceManager(oConfigDoc.NameTable);
                                    // The root element's own namespace is bound to "xs", so the
                                    // query works whether or not the file declares a default
                                    // namespace.
                                    oManager.AddNamespace("xs", oRootElement.NamespaceURI);
                                    XmlNode oLanguageNode = oRootElement.SelectSingleNode
                                        ("/xs:Language", oManager);

                                    if (oLanguageNode == null)
                                    {
                                        continue;
                                    }

                                    string strDisplayName = oLanguageNode.InnerText;
                                    XmlNode oIdNode = oLanguageNode.Attributes.GetNamedItem("id");
                                    if ((oIdNode != null) && (oIdNode.Value != null))
                                    {
                                        String strLanguageIso639Codes = oIdNode.Value.Trim();
                                        if (!sm_oLanguageCache.ContainsKey(file))
                                        {
                                            sm_oLanguageCache.Add(file, new KeyValuePair<string, string>(strLanguageIso639Codes, strDisplayName));
                                        }

                                        // Duplicate ids across files keep their first folder
                                        // result.
                                        if (!sm_SatelliteFolderExistCache.ContainsKey(strLanguageIso639Codes))
                                        {
                                            sm_SatelliteFolderExistCache.Add(strLanguageIso639Codes, IsSatelliteFolderExist(strLanguageIso639Codes));
                                        }
                                    }

                                }
                                catch (Exception)
                                {
                                }
                            }
                        }
                        sm_bLanguageInitialized = true;
                    }
                }
            }
        }

        /// <summary>
        /// Refresh default os language cache
        /// </summary>
        private static void RefreshOsLanguageCache()
        {
            if (!string.IsNullOrEmpty(sm_strOsLanguage))
            {
                return;
            }

            CultureInfo oLanguge = null;
            try
            {
                #region GetUiLanguageId
                int nLanguage = 0;
                Version oVersion = Environment.OSVersion.Version;

                // Windows versions below 5.1 use the user locale; 5.1 and later use the user UI
                // language.
                if (oVersion.Major <= 5 && oVersion.Minor < 1)
                {
                    nLanguage = GetUserDefaultLCID();
                }
                else if (oVersion.Major == 5 && oVersion.Minor >= 1)
                {
                    nLanguage = GetUserDefaultUILanguage();
                }
                else if (oVersion.Major >= 6)
                {
                    nLanguage = GetUserDefaultUILanguage();
                }
                #endregion GetUiLanguageId

                // If nLanguage is still 0 or is unsupported, the constructor throws and the
                // current culture is used instead.
                oLanguge = new CultureInfo(nLanguage);
            }
            catch (Exception)
            {
                oLanguge = System.Globalization.CultureInfo.CurrentCulture;
            }

            // English, or a language with no satellite folder, resolves to "en-US".
            if (oLanguge.Name.StartsWith("en", StringComparison.OrdinalIgnoreCase) || !IsSatelliteFolderExist(oLanguge))
            {
                sm_strOsLanguage = "en-US";
                return;
            }

            sm_strOsLanguage = SelectBestLanguage(oLanguge);
        }

        /// <summary>
        /// Get flag file name of language name
        /// </summary>
        /// <param name="strLanguage">language name</param>
        /// <returns>return flag file name , if found; otherwise empty string.</returns>
        private static String GetLanguageFlagFileName(String strLanguage)
        {
            String strFlagFileName = String.Empty;
            // Matches the language id case-insensitively and returns the path of the first
            // language file declaring it, or an empty string when none does.
            foreach (String strFile in sm_oLanguageCache.Keys)
            {
                if (String.Compare(sm_oLanguageCache[strFile].Key, strLanguage, true) == 0)
                {
                    strFlagFileName = strFile;
                    break;
                }
            }
            return strFlagFileName;
        }

        /// <summary>
        /// Select best language by previous language
        /// </summary>
        /// <param name="strLanguage">previous language</param>
        /// <returns>Return best language or itself</returns>
        private static String SelectBestLanguageFromPreviousLanguage(String strLanguage)
        {
            List<String> oLanguages = new List<string>();

            foreach (KeyValuePair<string, string> oLanguagePair in sm_oLanguageCache.Values)
            {
                // Matches exact ids or ids that extend the stored code, for example "de" matching
                // "de-DE"; the first match in cache order is returned. With no match, the input is
                // returned unchanged.
                if ((string.Compare(oLanguagePair.Key, strLanguage, true) == 0)
                    || (oLanguagePair.Key.StartsWith(string.Format("{0}-", strLanguage))))
                {
                    oLanguages.Add(oLanguagePair.Key);
                }
            }

            if (oLanguages.Count > 0)
            {
                return oLanguages[0];
            }

            return strLanguage;
        }

        /// <summary>
        /// Returns the first installed id whose prefix matches the culture name or its two-letter
        /// language; for example "fr-CA" selects an installed "fr-FR". Otherwise it recurses to the
        /// parent culture and ends with "en-US" at the invariant culture.
        /// </summary>
        private static string SelectBestLanguage(CultureInfo oOsCulture)
        {
            if (string.IsNullOrEmpty(oOsCulture.Name) || "en".Equals(oOsCulture.Name, StringComparison.OrdinalIgnoreCase))
            {
                return "en-US";
            }
            foreach (KeyValuePair<String, String> language in sm_oLanguageCache.Values)
            {
                String strLanguageIso639Codes = language.Key;
                if (strLanguageIso639Codes.StartsWith(oOsCulture.Name) || strLanguageIso639Codes.StartsWith(oOsCulture.TwoLetterISOLanguageName))
                {
                    return strLanguageIso639Codes;
                }
            }
            return SelectBestLanguage(oOsCulture.Parent);
        }
        #endregion private methods
    }
#pragma warning restore 1591
}
