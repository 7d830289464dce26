/*
 * Reads the proxy settings from toaconfig.xml in the machine-wide application data folder: a host
 * name, an access key kept in the licServiceURI element and a poll interval from cacheSync. The
 * static constructor builds the path and creates its folder. Each instance loads the file in its
 * constructor, so a missing file or a missing or empty hostname or licServiceURI makes
 * construction throw. cacheSync is optional, and any unusable value keeps the 5000 ms default.
 * Unless licServiceURI carries default="True", the loaded values are written back through
 * SaveSettings, which rebuilds the whole file.
 */
namespace Galtarix.Licensing
{
    using System;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;
    using Galtarix.Licensing.TotalAgility.ProxyCommon.Logging;

    public partial class ServiceConfiguration
    {
        private static readonly Logger Log;

        /// <summary>
        /// Set once in the static constructor: first the folder, then the full file path inside it.
        /// </summary>
        private static readonly string ConfigFilePath;

        private string hostName = string.Empty;
        private string accessKey = string.Empty;
        /// <summary>
        /// Kept unless cacheSync holds a positive integer.
        /// </summary>
        private TimeSpan pollInterval = TimeSpan.FromMilliseconds(5000);

        static ServiceConfiguration()
        {
            Log = Logger.GetAssemblyLogger<ServiceConfiguration>();

            // If this path cannot be built or created, the static constructor throws and every
            // later use of the type raises TypeInitializationException.
            ConfigFilePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "TotalAgility");

            if (!Directory.Exists(ConfigFilePath))
            {
                Directory.CreateDirectory(ConfigFilePath); 
            }

            ConfigFilePath = Path.Combine(ConfigFilePath, "toaconfig.xml");
        }        

        internal ServiceConfiguration()
        {
            // Any exception from loading escapes here, so no instance exists for a broken config.
            LoadConfiguration();
        }

        public string GetHostName()
        {
            return this.hostName;
        }

        public string GetAccessKey()
        {
            return this.accessKey;
        }

        public TimeSpan GetPollInterval()
        {
            return this.pollInterval;
        }

        private void LoadConfiguration()
        {
            using (var activity = Log.StartNewActivity("LoadProxyConfig"))
            {
                if (File.Exists(ConfigFilePath))
                {
                    Log.LogVerbose("Loading proxy config from '{0}' file...", ConfigFilePath);

                    // Malformed XML throws here and aborts construction.
                    var config = XDocument.Load(ConfigFilePath);

                    // Descendants matches at any depth, and SingleOrDefault throws
                    // InvalidOperationException if more than one hostname element exists.
                    var hostNameElement = config.Descendants("hostname").SingleOrDefault();
                    if (hostNameElement != null)
                    {
                        this.hostName = hostNameElement.Value;

                        if (string.IsNullOrEmpty(this.hostName))
                        {
                            throw new ArgumentException("'hostname' element in toaconfig.xml file on proxy server machine is empty.");
                        }

                        Log.LogVerbose("'hostname' element in toaconfig.xml file on proxy server machine has value '{0}'.", this.hostName);
                    }
                    else
                    {
                        throw new ArgumentException("Cannot find 'hostname' element in toaconfig.xml file on proxy server machine.");
                    }

                    var licServiceURIElement = config.Descendants("licServiceURI").SingleOrDefault();
                    bool defaultLicServiceUri;
                    if (licServiceURIElement != null)
                    {
                        // The value is trimmed, so a whitespace-only element counts as empty and
                        // is rejected below.
                        this.accessKey = ReadElementValue(licServiceURIElement, out defaultLicServiceUri);

                        if (string.IsNullOrEmpty(this.accessKey))
                        {
                            throw new ArgumentException("'licServiceURI' element in toaconfig.xml file on proxy server machine is empty.");
                        }

                        if (!defaultLicServiceUri)
                        {
                            Log.LogVerbose("'licServiceURI' element in toaconfig.xml file on proxy server machine is not default.");
                        }

                        // The access key itself is masked in the log.
                        Log.LogVerbose("'licServiceURI' element in toaconfig.xml file on proxy server machine has value '{0}'.", "****");
                    }
                    else
                    {
                        throw new ArgumentException("Cannot find 'licServiceURI' element in toaconfig.xml file on proxy server machine.");
                    }

                    var timeoutElement = config.Descendants("cacheSync").SingleOrDefault();
                    if (timeoutElement != null)
                    {
                        int refreshTimeout;
                        // For example, "10000" gives a 10 s interval, while "0", "-5" or "abc"
                        // leave the 5000 ms default.
                        if (int.TryParse(timeoutElement.Value, out refreshTimeout))
                        {
                            if (refreshTimeout > 0)
                            {
                                this.pollInterval = TimeSpan.FromMilliseconds(refreshTimeout);
                                Log.LogVerbose("'cacheSync' element in toaconfig.xml file on proxy server machine has value {0}.", refreshTimeout);
                            }
                            else
                            {
                                Log.LogVerbose("'cacheSync' element in toaconfig.xml file on proxy server machine must be positive integer in order to be used. Using default value({0} ms) for background cache refresh interval.", (int)this.pollInterval.TotalMilliseconds);
                            }
                        }
                        else
                        {
                            Log.LogVerbose("'cacheSync' element in toaconfig.xml file on proxy server machine must be integer in order to be used. Using default value({0} ms) for background cache refresh interval.", (int)this.pollInterval.TotalMilliseconds);
                        }
                    }
                    else
                    {
                        Log.LogWarning("Cannot find 'cacheSync' element in toaconfig.xml file on proxy server machine.");
                    }
                    
                    Log.LogVerbose("Loaded configuration from proxy config file '{0}'.", ConfigFilePath);

                    // The flag is false both when the attribute says False and when it is missing
                    // or unparsable, so all of those cases trigger a rewrite.
                    if (!defaultLicServiceUri)
                    {
                        SaveSettings(this.hostName, this.accessKey, this.pollInterval);
                    }
                }
                else
                {
                    Log.LogVerbose("Proxy config file '{0}' doesn't exist.", ConfigFilePath);
                    throw new ArgumentException("Proxy config file doesn't exist.");
                }
            }
        }

        internal static void SaveSettings(string hostname, string licServiceURI, TimeSpan backgroundCacheUpdateInterval)
        {
            using (var activity = Log.StartNewActivity("SaveProxyConfig"))
            {
                try
                {
                    var hostNameElement = new XElement("hostname", hostname);
                    // The empty clean attribute is removed again by UpdateElementValue, so the
                    // saved element keeps only default="False".
                    var licServiceURIElement = new XElement("licServiceURI", licServiceURI, new XAttribute("default", bool.FalseString), new XAttribute("clean", string.Empty));
                    UpdateElementValue(licServiceURIElement);
                    // The cast drops any fractional milliseconds.
                    var refreshTimeout = (int)backgroundCacheUpdateInterval.TotalMilliseconds;
                    var timeoutElement = new XElement("cacheSync", refreshTimeout);
                    // Loading finds elements with Descendants, so the root's name is not checked
                    // when the file is read back.
                    var configurationElement = new XElement("TotalAgiltyLicProxy", hostNameElement, licServiceURIElement, timeoutElement);
                    var xdocConfig = new XDocument(new XDeclaration("1.0", "utf-8", string.Empty), configurationElement);
                    // Overwrites the whole file; anything else the previous file held is lost.
                    xdocConfig.Save(ConfigFilePath);
                    Log.LogVerbose("Saved configuration to proxy config file '{0}'.", ConfigFilePath);
                }
                catch (Exception ex)
                {
                    Log.LogError("Failed saving configuration to proxy config file, error:\r\n {0}", ex.ToString());
                    // When called from LoadConfiguration, a save failure rethrown here aborts
                    // construction as well.
                    throw;
                }
            }
        }

        /// <summary>
        /// The element's value, trimmed; isDefault tells whether its default attribute says True.
        /// </summary>
        private static string ReadElementValue(XElement element, out bool isDefault)
        {
            // A missing attribute casts to null, TryParse then fails and sets isDefault to false.
            // Parsing ignores case, so "true" also counts.
            bool.TryParse((string)element.Attribute("default"), out isDefault);
            return element.Value.Trim();
        }

        /// <summary>
        /// Trims the element's value and drops its attributes that hold no value.
        /// </summary>
        private static void UpdateElementValue(XElement element)
        {
            element.Value = element.Value.Trim();
            // Removes every attribute whose value is an empty string.
            element.Attributes().Where(a => a.Value.Length == 0).Remove();
        }
    }
}
