/*
 * Runs the licensing server as a capture service. Init first migrates older license data when a
 * marker file is missing. It then builds server options from standalone mode and from the ACConfig
 * licensing entry for this machine, and hands them to the base license server. Start and Stop
 * forward to that base server. ValidateErrorResources and RequiredResources both concern one
 * folder, LocalLicenseFolder, whose location depends on which data directories exist and on
 * standalone mode. The remaining members report fixed values or localized strings to the service
 * host.
 */
using System;
using System.Text;
using System.Resources;
using Galtarix.SAL;
using Galtarix.SAL.Server;
using Galtarix.ACService;
using Galtarix.RENLETEC.Configuration;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Error;
using System.IO;
using System.Xml;

namespace Galtarix.RENLETEC.ACLicSrv
{
    public class LicServer : SALicSvr, IAscentCaptureService
    {
        const string cm_strDisplayName = "DisplayName";
        /// <summary>
        /// Both access strings are format strings: ValidateErrorResources fills their first
        /// placeholder with the license folder path.
        /// </summary>
        const string cm_strNoReadAccess = "NoReadAccess";
        const string cm_strNoWriteAccess = "NoWriteAccess";
        /// <summary>
        /// Constant value; it does not change with the WCF or legacy port options chosen in Init.
        /// </summary>
        public string Protocol
        {
            get
            {
                return "http";
            }
        }

        #region IAscentCaptureService Members

        #region Implemented Methods
        /// <summary>
        /// Runs migration, option building and base initialization, in that order. Failures while
        /// reading the configuration or while initializing the base are logged and not rethrown, so
        /// Init returns normally even when base.Init failed. An exception from the upgrade step is
        /// not caught here and leaves Init.
        /// </summary>
        public void Init(IServiceUtil oServiceUtil)
        {
            // Migration runs before base.Init, so copied files and registry values are already in
            // place when the base server is initialized.
            UpgradeLicenseData upgradeLicenseData = new UpgradeLicenseData();
            if (upgradeLicenseData.NeedsUpgrade()) {
                upgradeLicenseData.Upgrade();
            }

            // Defaults are a virtual server with the 'both' WCF type. Standalone installs switch
            // to the standalone type, and the ACConfig entry below may override the ports and the
            // WCF type.
            SALicSvrOptions serverOptions = new SALicSvrOptions();
            serverOptions.ServerType = eSALicSvrType.eSALicSvrVirtual;
            if(AscentInfo.IsStandalone())
            {
                serverOptions.ServerType = eSALicSvrType.eSALicSvrStandalone;
            }
            serverOptions.WcfServerType = eSALLicSvrWcfType.eSALLicSvrWcfBoth;

            try
            {
                // retrieve ACConfig value
                IACConfig config = new ACConfig();
                // Read's result is parsed as XML. Any exception from loading, parsing or querying
                // falls to the catch below, which keeps the options as set so far.
                config.Initialize(null, null);
                XmlDocument fileContents = new XmlDocument();
                fileContents.LoadXml(config.Read());

                // Only Service elements under ACConfig/Services/Licensing are considered, and
                // elements without a Host attribute are skipped. The first element whose Host
                // equals this machine's name, ignoring case, supplies the settings, and the break
                // ends the loop there, so later entries for the same host are ignored.
                XmlNodeList licensingNodeList = fileContents.SelectNodes("//ACConfig/Services/Licensing/Service");
                foreach (XmlElement licensingElement in licensingNodeList)
                {
                    if (licensingElement.HasAttribute("Host"))
                    {
                        string serverName = licensingElement.Attributes["Host"].Value;
                        if (string.Compare(serverName, System.Environment.MachineName, StringComparison.OrdinalIgnoreCase) == 0)
                        {
                            if (licensingElement.HasAttribute("Port"))
                            {
                                string strPort = licensingElement.Attributes["Port"].Value;
                                int iPort = 0;
                                // A non-numeric value such as "abc" leaves the port at its
                                // default. No range check is made, so any Int32, including zero or
                                // a negative number, is passed on.
                                if (Int32.TryParse(strPort, out iPort))
                                {
                                    serverOptions.LegacyServerPort = iPort;
                                }
                            }

                            if (licensingElement.HasAttribute("WcfPort"))
                            {
                                string strPort = licensingElement.Attributes["WcfPort"].Value;
                                int iPort = 0;
                                if (Int32.TryParse(strPort, out iPort))
                                {
                                    serverOptions.WcfServerPort = iPort;
                                }
                            }

                            // Only "WcfOnly" and "LegacyOnly", in any case, change the type.
                            // LegacyOnly maps to the local-only enum value, and any other text
                            // keeps the 'both' setting.
                            if (licensingElement.HasAttribute("WcfType"))
                            {
                                string strWcfType = licensingElement.Attributes["WcfType"].Value;
                                if (string.Compare(strWcfType, "WcfOnly", StringComparison.OrdinalIgnoreCase) == 0)
                                {
                                    serverOptions.WcfServerType = eSALLicSvrWcfType.eSALLicSvrWcfOnly;
                                }
                                else if (string.Compare(strWcfType, "LegacyOnly", StringComparison.OrdinalIgnoreCase) == 0)
                                {
                                    serverOptions.WcfServerType = eSALLicSvrWcfType.eSALLicSvrLocalOnly;
                                }
                            }

                            break;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Only a warning is written; startup goes on to base.Init with the options
                // gathered so far.
                oServiceUtil.WriteEventLogEntryWarning("Error reading ACConfig file on license server startup: " + e.Message);
            }

            try
            {
                base.Init(serverOptions);
            }
            catch (Exception se)
            {
                // A base initialization error is written to the event log and to the capture log,
                // with zero module, operation and severity codes, and is then swallowed.
                oServiceUtil.WriteEventLogEntryWarning(se.Message);
                oServiceUtil.WriteCaptureLogEntry(se.Source, 0 /*m_iModule*/, 0 /*m_iOperation*/, 0 /*m_iScanMod*/, 0 /*m_iBatchMod*/, 0 /*int Severity*/, se.Message, "", se.StackTrace);
            }
        }

        #endregion

        /// <summary>
        /// Probes the license folder for read and then write access. It returns null when both
        /// probes succeed. Otherwise it returns a one-element array with a localized message that
        /// names the folder. A read failure takes precedence, because the write probe only runs
        /// after the read probe has passed. A DorvolinException propagates unchanged, and any other
        /// escaping exception, for example from the folder lookup or from resource loading, is
        /// wrapped in one.
        /// </summary>
        public string[] ValidateErrorResources()
        {

            try
            {
                string strPath = LocalLicenseFolder;
                bool bHasRead = false;
                bool bHasWrite = false;
                try
                {
                    // Check for read permission.
                    DirectoryInfo oDir = new DirectoryInfo(strPath);
                    // GetFiles lists only the folder's top level. A missing folder throws here and
                    // so counts as no read access.
                    FileInfo[] aFileInfo = oDir.GetFiles();
                    // When files are present, the probe opens the first one read-only and closes
                    // it at once without reading anything.
                    if (aFileInfo.GetLength(0) > 0)
                    {
                        // There's some files there, see if we can read one.
                        FileStream oFile = new FileStream(aFileInfo[0].FullName, FileMode.Open, FileAccess.Read);
                        oFile.Close();
                    }
                    else
                    {
                        // No files in the directory, try going through the subdirectories.
                        DirectoryInfo[] aDirs = oDir.GetDirectories();
                        // It is too much work to pick the right subdir and find a file that way without recursion.
                        // We would need to have all the license data required for a hospital site before we can test that properly.
                        // Instead let's assume that FileSystemInfo.GetDirectories() throws the exception for this.
                    }
                    // Reached only if no probe threw. The empty catch leaves bHasRead false for
                    // any failure.
                    bHasRead = true;
                }
                catch
                {
                }
                if ( bHasRead )
                {
                    // Check for write permission.
                    try
                    {
                        // The write probe creates and then deletes a fixed-name file in the
                        // folder, and a throw at either step leaves bHasWrite false. A file that
                        // already has that name is truncated by FileMode.Create and then deleted.
                        string strTempFile = Path.Combine(strPath, "{893E1AE3-E6B1-46f1-AA57-910E023512B9}");
                        FileStream oTempFile = new FileStream(strTempFile, FileMode.Create, FileAccess.Write);
                        oTempFile.Close();
                        File.Delete(strTempFile);
                        bHasWrite = true;
                    }
                    catch
                    {
                    }
                }
                if (!bHasRead || !bHasWrite)
                {
                    // Something failed.
                    ACLicSrvRes oRes = new ACLicSrvRes();
                    string strNoAccessFormat = !bHasRead ? DorvolinResourceManager.ReplaceProductTokens(oRes.GetString(cm_strNoReadAccess)) : DorvolinResourceManager.ReplaceProductTokens(oRes.GetString(cm_strNoWriteAccess));
                    return new string[] { string.Format(strNoAccessFormat, strPath) };
                }
            }
            catch (DorvolinException)
            {
                throw;
            }
            catch (Exception e)
            {
                throw new DorvolinException("AcLicSrv", e);
            }
            // Null means there are no errors, the same answer ValidateWarningResources gives.
            return null;
        }
        public string[] ValidateWarningResources()
        {
            return null;
        }

        public string DisplayName
        {
            get
            {
                // A new resource manager is created on every read of DisplayName.
                ACLicSrvRes oRes = new ACLicSrvRes();
                return oRes.GetString(cm_strDisplayName);
            }
        }

        public long HelpID
        {
            get
            {
                return 25706L;
            }
        }

        public string Key
        {
            get
            {
                return "Licensing\\Licensing Service";
            }
        }


        /// <summary>
        /// Explicit interface implementations, so the host's Start and Stop calls reach the base
        /// license server.
        /// </summary>
        void IService.Start()
        {
            base.Start();
        }

        void IService.Stop()
        {
            base.Stop();
        }

        public string[] Dependencies
        {
            get
            {
                return null;
            }
        }

        public bool RequiredLogonUser
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Declares the same folder that ValidateErrorResources probes, with read/write access. A
        /// new one-element array is built on each read.
        /// </summary>
        public RequiredResource[] RequiredResources
        {
            get
            {
                RequiredResource[] aRequiredResource = new RequiredResource[1];
                aRequiredResource[0] = new RequiredResource(LocalLicenseFolder, AccessTypeEnum.ReadWrite);
                return aRequiredResource;
            }
        }

        /// <summary>
        /// Tries three sources in order. If the Server\DB folder under the product folder in common
        /// application data exists, it returns the product folder itself, not the DB subfolder.
        /// Failing that, standalone installs use AscentInfo.ServerPath. In all other cases the path
        /// is derived from AscentInfo.LocalPath.
        /// </summary>
        private string LocalLicenseFolder
        {
            get
            {
                string strPath = "";
                string strAppData = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData),
                    "Galtarix\\Ascent");
                if (Directory.Exists(Path.Combine(strAppData, "Server\\DB")))
                {
                    strPath = strAppData;
                }
                else
                {
                    if (AscentInfo.IsStandalone())
                    {
                        return AscentInfo.ServerPath;
                    }

                    // Use the AscentInfo to determine where the program files are, we need to get around the 
                    // AscentInfo's use of the HKEY_CURRENT_USER registry key to find this information.
                    // AscentInfo.Local returned e:\DE Transition\Server\DB earlier.
                    // Now it returns e:\DE Transition\Server\DB\ServLib
                    strPath = AscentInfo.LocalPath;
                    // Trim off the ServLib here since we need all upgrades to peer with that subdirectory.
                    strPath = strPath.Substring(0, strPath.LastIndexOf('\\'));
                    // LocalPath must contain a backslash, because otherwise the Substring above
                    // gets -1 and throws. The check below trims one more level only when the last
                    // segment begins with ServLib. For C:\X\DB\ServLib the last backslash is at 7
                    // and ServLib starts at 8, so the result is C:\X\DB. For C:\X\Server\DB,
                    // ServLib is not found (-1) and the path is left unchanged.
                    int iSlash = strPath.LastIndexOf("ServLib");
                    int iBackSlash = strPath.LastIndexOf('\\');

                    if (iSlash == (iBackSlash + 1))
                    {
                        strPath = strPath.Substring(0, iBackSlash);
                    }
                }


                return strPath;
            }
        }
        #endregion
    }
}
