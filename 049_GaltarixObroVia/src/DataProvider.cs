using System;
using System.Collections.Generic;
using System.Reflection;
using System.Data;
using System.IO;

using Microsoft.Win32;



namespace Galtarix.ObroVia
{
    public abstract class DataProvider : IDataProvider
    {
        public abstract Assembly Assembly { get; }
        public abstract bool IsSupportedDataProviderVersion { get; }
        public abstract IDbConnection CreateConnection();
        public abstract IDbDataParameter CreateParameter();

        private IAppSettings m_oSettings = new AppSettings();

        protected bool CheckSupportedDataProviderVersion(string strExpectedVersion, string strMachineConfigSetting)
        {
            AssemblyName name = new AssemblyName(Assembly.FullName);
            // Supported when the loaded assembly version is equal to or newer than the expected
            // one, e.g. expected 2.102 with actual 2.112 passes.
            bool bIsSupported = CompareVersions(strExpectedVersion, name.Version);
            // A machine config value of exactly "Override" accepts any version.
            bIsSupported = bIsSupported || (strMachineConfigSetting == "Override");
            return bIsSupported;
        }
        protected bool CompareVersions(string strExpected, Version oActual)
        {
            Version expected = new Version(strExpected);
            return (expected.CompareTo(oActual) <= 0);
        }

        protected IAppSettings AppSettings
        {
            get
            {
                return m_oSettings;
            }
        }

        /// <summary>
        /// Finds the odp.net folder of the latest installed ODP.NET version that holds either the
        /// bin\4 or the bin\2.x Oracle.DataAccess.dll.  Returns an empty string if none is found.
        /// </summary>        
        public static string FindODPNetBinaryPath()
        {
            List<Version> oVersions = new List<Version>();

            // Search the windows registry for all installed version of ODP.NET
            RegistryKey oKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Oracle\ODP.NET");
            if (oKey != null)
            {
                string[] subKeyNames = oKey.GetSubKeyNames();
                foreach (string subKeyName in subKeyNames)
                {
                    // Every subkey name under ODP.NET must parse as a version; any other name
                    // throws here.
                    Version ver = new Version(subKeyName);
                    oVersions.Add(ver);
                }

                oVersions.Sort();
                // Sorted newest first, so the loop below picks the highest installed version that
                // has a usable dll.
                oVersions.Reverse();
            }

            bool bFound = false;
            string strODPNetPath = "";

            // Go through all potential versions of ODP.NET installed, and find the first one which has either the 2.x or the 4.0 dll available
            foreach (Version ver in oVersions)
            {
                // When oKey is null, oVersions is empty, so this line is never reached with a null
                // key.
                RegistryKey oSubKey = oKey.OpenSubKey(ver.ToString());

                if (oSubKey != null)
                {
                    string strDLLPath = Convert.ToString(oSubKey.GetValue("DllPath"));
                    if (strDLLPath != null && strDLLPath.Length > 0)
                    {
                        // The regsitry key points to <ORACLE_HOME>/odp.net/bin - we need to drop the bin
                        // Drop the trailing \ or / if there is one
                        strDLLPath = strDLLPath.TrimEnd(new char[] { '\\' });
                        // Only one trailing separator kind is removed per call, so a path ending
                        // in "\/" keeps its backslash.
                        strDLLPath = strDLLPath.TrimEnd(new char[] { '/' });

                        // Drop the bin if present
                        if (strDLLPath.EndsWith(@"\bin"))
                        {
                            // Drops the four characters of "\bin" so the result is the Oracle
                            // home, e.g. C:\oracle\odp.net\bin becomes C:\oracle\odp.net, not
                            // reduced further.
                            strDLLPath = strDLLPath.Substring(0, strDLLPath.Length - 4);
                        }
                        else if (strDLLPath.EndsWith(@"/bin"))
                        {
                            strDLLPath = strDLLPath.Substring(0, strDLLPath.Length - 4);
                        }

                        // See if we can find the 4.0 dll
                        bFound = System.IO.File.Exists(Path.Combine(strDLLPath, @"odp.net\bin\4\Oracle.DataAccess.dll"));
                        if (bFound)
                        {
                            strODPNetPath = Path.Combine(strDLLPath, "odp.net");
                            oSubKey.Close();
                            break;
                        }

                        // See if we can find the 2.x (32-bit) dll
                        bFound = System.IO.File.Exists(Path.Combine(strDLLPath, @"odp.net\bin\2.x\Oracle.DataAccess.dll"));
                        if (bFound)
                        {
                            strODPNetPath = Path.Combine(strDLLPath, "odp.net");
                            oSubKey.Close();
                            break;
                        }
                    }

                    oSubKey.Close();
                }
            }

            if (oKey != null)
            {
                oKey.Close();
            }

            // Empty when no registry key or no matching dll is found.
            return strODPNetPath;
        }
    }
}
