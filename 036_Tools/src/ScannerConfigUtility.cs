using System;
using System.IO;
using Galtarix.VRS.Administration.Console.Tools;

/// <summary>
/// Utility class to work with the ScannerConfig.xml file located under the user app data directory
/// </summary>
public class ScannerConfigUtility : IDisposable
{
    private string m_strSCAppDataPath = string.Empty;
    private string m_strScannerConfigPath = string.Empty;
    private string m_strScannerConfigFilePath = string.Empty;

    private CacheableXmlFileConfig<ScannerConfig> m_oScannerConfigCache = null;

    private bool m_bDisposed = false;

    public ScannerConfigUtility()
    {
        // Same per-user roaming folder as AdminConfig, in its own subfolder.
        m_strSCAppDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"Galtarix\VRS");
        m_strScannerConfigPath = Path.Combine(m_strSCAppDataPath, @"ScannerConfig\");
        m_strScannerConfigFilePath = Path.Combine(m_strScannerConfigPath, @"ScannerConfig.xml");

        // The file name is the machine-wide mutex name; it must differ from the AdminConfig one so
        // the two files are not locked together.
        m_oScannerConfigCache = new CacheableXmlFileConfig<ScannerConfig>(m_strScannerConfigFilePath, "ScannerConfig.xml");
    }

    /// <summary>
    /// Load configuration from ScannerConfig.xml from current user's application data folder
    /// If the file is not present, default configuration will be returned
    /// </summary>
    /// <returns>XmlFile instance for the current configuration</returns>
    public ScannerConfig Load()
    {
        return m_oScannerConfigCache.ReadConfig();
    }

    /// <summary>
    /// Save configuration in ScannerConfig.xml in current user's application data folder
    /// </summary>
    /// <param name="oScannerConfig">Current configuration to be saved</param>
    /// <returns>true if the configuration was successfully written, false otherwise</returns>
    public bool Save(ScannerConfig oScannerConfig)
    {
        // False also when the content matches the cached copy and nothing was written.
        return m_oScannerConfigCache.WriteConfig(oScannerConfig);
    }

    #region IDisposable Members

    /// <summary>
    /// Dispose
    /// </summary>
    public void Dispose()
    {
        Dispose(true);
        GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Dispose
    /// </summary>
    /// <param name="bDisposing">true if being disposed</param>
    protected void Dispose(bool bDisposing)
    {
        // The flag makes repeat calls harmless.
        if (!m_bDisposed)
        {
            if (m_oScannerConfigCache != null)
            {
                m_oScannerConfigCache.Dispose();
            }
        }

        m_bDisposed = true;
    }
    #endregion
}
