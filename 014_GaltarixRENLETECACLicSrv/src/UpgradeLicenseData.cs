/*
 * Moves license data from the older capture layout into the SAL layout. The constructor resolves
 * two source folders and two target folders. NeedsUpgrade tests for one marker file in the server
 * target, and Upgrade copies a fixed set of registry values and files. Every copy only adds: a
 * registry value or file that already exists at the target is left as it is, so running Upgrade
 * again only fills in what is still missing.
 */
using System;
using System.IO;
using System.Linq;
using System.Data;
using System.Security.AccessControl;
using Microsoft.Win32;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.RENLETEC.ACLicSrv
{
    internal class UpgradeLicenseData
    {
        /// <summary>
        /// The server and client source folders in the old layout and the matching SAL target
        /// folders, each set once by the constructor.
        /// </summary>
        private readonly string CaptureServerDataFilesLocation;
        private readonly string CaptureClientDataFilesLocation;
        private readonly string SalServerDataFilesLocation;
        private readonly string SalClientDataFilesLocation;

        internal UpgradeLicenseData()
		{
            string programData = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);

            string captureServerPath = Path.Combine(programData, "Galtarix");
            captureServerPath = Path.Combine(captureServerPath, "Capture");
            captureServerPath = Path.Combine(captureServerPath, "Server");
            captureServerPath = Path.Combine(captureServerPath, "DB");

            // The server source is chosen from three folders in order. First is the DB folder
            // under common application data. Next is a folder relative to ExePath, one level up
            // for standalone installs and two levels up otherwise. Last is the Reserved subfolder
            // of LocalPath, which is taken without an existence check; if it is missing, no file
            // gets copied.
            if (!Directory.Exists(captureServerPath))
            {
                captureServerPath = AscentInfo.IsStandalone() ? AscentInfo.ExePath + @"\..\Server\DB\" : AscentInfo.ExePath + @"\..\..\Server\DB\"; 
                if (!Directory.Exists(captureServerPath))
                {
                    captureServerPath = AscentInfo.LocalPath + @"\Reserved\";
                }
            }
            
            CaptureServerDataFilesLocation = captureServerPath;
            // The client source depends only on LocalPath. The targets below are fixed paths under
            // common application data and are not checked here, because CopyFileData creates the
            // target folder when it copies.
            CaptureClientDataFilesLocation = AscentInfo.LocalPath + @"\Scripts\";

            SalServerDataFilesLocation = Path.Combine(programData, "Galtarix");
            SalServerDataFilesLocation = Path.Combine(SalServerDataFilesLocation, "AppLogging");
            SalServerDataFilesLocation = Path.Combine(SalServerDataFilesLocation, "DB");

            SalClientDataFilesLocation = Path.Combine(programData, "Galtarix Image Products");
            SalClientDataFilesLocation = Path.Combine(SalClientDataFilesLocation, "Local");
            SalClientDataFilesLocation = Path.Combine(SalClientDataFilesLocation, "Scripts");
        }

        /// <summary>
        /// Copies registry values first, then the server files, then the one client file. Any
        /// exception, such as a registry access denial, stops the remaining steps and propagates
        /// out of LicServer.Init.
        /// </summary>
        public void Upgrade()
        {
            // copy registry information
            CopyRegistryData("CLSID");
            CopyRegistryData("CodeBase");
            CopyRegistryData("ForceLicDebugLog");
            CopyRegistryData("LicVolumeSyncLimit");
            CopyRegistryData("LicVolumeUseLog");
            CopyRegistryData("SendRemoteLog");
            CopyRegistryData("SendRemoteLog");
            CopyRegistryData("LicAutoRequestRemoteLog");

            // copy server file data
            CopyServerFileData("GeI4kSDF.ALX", "GeI4kSDF.LOG");
            CopyServerFileData("K324MtFz.ALX", "K324MtFz.LOG");
            CopyServerFileData("1y4AK2r5.ALX", "1y4AK2r5.LOG");
            CopyServerFileData("1z4g2x35.ALX", "1z4g2x35.LOG");
            CopyServerFileData("rYmxzv4.ALX", "rYmxzv4.LOG");
            CopyServerFileData("19Mt73x.ALX", "19Mt73x.LOG");

            // copy client file data
            CopyClientFileData("FormDef.sbx", "FormDef.scr");
        }

        public bool NeedsUpgrade()
        {
            // The marker is the target of one of the server copies. If its source file is absent,
            // the marker is never created, so NeedsUpgrade stays true and Upgrade reruns at every
            // startup, each time only adding what is still missing.
            return !File.Exists(Path.Combine(SalServerDataFilesLocation, "1y4AK2r5.LOG"));
        }

        /// <summary>
        /// Copies one named value from the machine-wide legacy key. It then repeats the copy for
        /// every subkey of HKEY_USERS, each into the matching SAL key in the same hive.
        /// </summary>
        private void CopyRegistryData(string name)
        {
            // check the local machine for the keys
            CopyRegistryData(
                Registry.LocalMachine, 
                @"SOFTWARE\Galtarix Image Products\Ascent Capture\3.0", 
                @"Software\Galtarix\SALic", 
                name);

            // check the users keys
            foreach (string userKey in Registry.Users.GetSubKeyNames())
            {
                CopyRegistryData(
                    Registry.Users,
                    userKey + @"\Software\Galtarix Image Products\Ascent Capture",
                    userKey + @"\Software\Galtarix\SALic",
                    name);
            }
        }

        /// <summary>
        /// Opens the old key with read-only rights, so the source is never modified. Nothing is
        /// written when the old key or its value is missing. Otherwise the new key is opened with
        /// full control, or created, and the value is set only if the new key lacks it, so an
        /// existing target value is kept. SetValue infers the registry kind from the value's
        /// runtime type, so an Int32 read from a DWORD is written back as a DWORD.
        /// </summary>
        private void CopyRegistryData(RegistryKey key, string oldSubKeyName, string newSubKeyName, string name)
        {
            RegistryKey oldSubKey = key.OpenSubKey(
                oldSubKeyName, 
                RegistryKeyPermissionCheck.Default, 
                RegistryRights.ExecuteKey);
            
            if (oldSubKey == null)
            {
                // there is no registry section to copy from
                return;
            }

            object oldValue = oldSubKey.GetValue(name);
            
            if (oldValue != null)
            {
                RegistryKey newSubKey = key.OpenSubKey(
                    newSubKeyName, 
                    RegistryKeyPermissionCheck.ReadWriteSubTree, 
                    RegistryRights.FullControl);

                if (newSubKey == null)
                {
                    newSubKey = key.CreateSubKey(newSubKeyName);
                }

                if (newSubKey.GetValue(name) == null)
                {
                    newSubKey.SetValue(name, oldValue);
                }
            }
        }

        private void CopyClientFileData(string captureFileName, string salFileName)
        {
            CopyFileData(CaptureClientDataFilesLocation, captureFileName, SalClientDataFilesLocation, salFileName);
        }

        private void CopyServerFileData(string captureFileName, string salFileName)
        {
            CopyFileData(CaptureServerDataFilesLocation, captureFileName, SalServerDataFilesLocation, salFileName);
        }

        /// <summary>
        /// Copies only when the source exists and the target does not. CreateDirectory builds any
        /// missing levels of the target folder and does nothing if the folder already exists.
        /// File.Copy is called without overwrite, so it throws rather than replace a target that
        /// appeared after the check.
        /// </summary>
        private void CopyFileData(string captureLocation, string captureFileName, string salLocation, string salFileName)
        {
            string oldFileName = Path.Combine(captureLocation, captureFileName);
            string newFileName = Path.Combine(salLocation, salFileName);

            if (File.Exists(oldFileName) && !File.Exists(newFileName))
            {
                Directory.CreateDirectory(salLocation);
                File.Copy(oldFileName, newFileName);
            }
        }
    }
}
