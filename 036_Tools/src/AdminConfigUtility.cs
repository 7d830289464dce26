using System;
using System.IO;
using Galtarix.VRS.Administration.Console.Tools;

/// <summary>
/// Utility class to work with the AdminConfig.xml file located under the user app data directory
/// </summary>
public class AdminConfigUtility : IDisposable
{
    private string m_strACAppDataPath   = string.Empty;
    private string m_strAdminConfigPath = string.Empty;
    private string m_strAdminConfigFilePath = string.Empty;

    private CacheableXmlFileConfig<AdminConfig> m_oAdminConfigCache = null;

    private bool m_bDisposed = false;

    public AdminConfigUtility()
    {
        // Per-user roaming folder, so each Windows user has separate settings.
        m_strACAppDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"Galtarix\VRS");
        m_strAdminConfigPath = Path.Combine(m_strACAppDataPath, @"AdminConfig\");
        m_strAdminConfigFilePath = Path.Combine(m_strAdminConfigPath, @"AdminConfig.xml");

        // The file name doubles as the name of the machine-wide mutex, so every process using this
        // name serialises access to the file.
        m_oAdminConfigCache = new CacheableXmlFileConfig<AdminConfig>(m_strAdminConfigFilePath, "AdminConfig.xml");
    }

    /// <summary>
    /// Load configuration from AdminConfig.xml from current user's application data folder
    /// If the file is not present, default configuration will be returned
    /// </summary>
    /// <returns>XmlFile instance for the current configuration</returns>
    public AdminConfig Load()
    {
        return m_oAdminConfigCache.ReadConfig();
    }

    /// <summary>
    /// Save configuration in AdminConfig.xml in current user's application data folder
    /// </summary>
    /// <param name="oAdminConfig">Current configuration to be saved</param>
    /// <returns>true if the configuration was successfully written, false otherwise</returns>
    public bool Save(AdminConfig oAdminConfig)
    {
        // False also when the content matches the cached copy and nothing was written.
        return m_oAdminConfigCache.WriteConfig(oAdminConfig);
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
            if (m_oAdminConfigCache != null)
            {
                m_oAdminConfigCache.Dispose();
            }
        }

        m_bDisposed = true;
    }
    #endregion
}
