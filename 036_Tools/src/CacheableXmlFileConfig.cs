using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Xml.Serialization;

/// <summary>
/// Class to keep an in-memory cached copy of an XML config file.
/// Read/write access to the file is synchronized across processes through a named Mutex.
/// </summary>
/// <typeparam name="T">XML object type</typeparam>
public class CacheableXmlFileConfig<T> : IDisposable where T : new()
{
    private string m_strConfigFilePath;
    private string m_strConfigMutexName;
    
    private XmlSerializer m_oSerializer;

    private ReaderWriterLockSlim m_oCacheLock = new ReaderWriterLockSlim();

    private static string m_strXmlCached = string.Empty;
    private static long m_lFileDateTime = 0;

    private bool m_bDisposed = false;

    public CacheableXmlFileConfig(string strConfigFilePath, string strConfigMutexName)
    {
        m_strConfigFilePath = strConfigFilePath;
        m_strConfigMutexName = strConfigMutexName;

        // Building an XmlSerializer is costly, so it is created once per instance and reused.
        m_oSerializer = new XmlSerializer(typeof(T));

        // Always read from the file once, cache if the cache is empty.
        string strXml = string.Empty;
        long lFileDateTime = 0;
        // A zero timestamp means no file has been cached yet for this T; only then is the file
        // read eagerly.
        ReadFromCache(ref strXml, ref lFileDateTime);
        if (lFileDateTime == 0)
        {
            ReadConfig();
        }
    }

    /// <summary>
    /// Read config from the file.
    /// Cross-process thread-safe with the use of Mutex to read from the file ONLY if the date and time of the 
    /// file has been changed since the last time that we have read from it.
    /// </summary>
    /// <returns>Config object of type T</returns>
    public T ReadConfig()
    {
        // Returned as-is when the file does not exist, giving T's constructor defaults.
        T oConfig = new T();

        if (File.Exists(m_strConfigFilePath))
        {
            // Read from cache everytime.
            // Read from file only if the file has changed.
            string strXml = string.Empty;
            // The last-write time is the only change test: a rewrite that keeps the same timestamp
            // is served from the cache.
            long lFileDateTime = File.GetLastWriteTime(m_strConfigFilePath).ToFileTime();
            long lLastFileDateTime = 0;

            ReadFromCache(ref strXml, ref lLastFileDateTime);

            if (lFileDateTime != lLastFileDateTime)
            {
                // Open the file and lock using mutex
                bool bRequireExclusivity = false;

                // Asks for initial ownership; the out flag is true only when this call created the
                // mutex and therefore already owns it.
                Mutex oConfigFileMutex = new Mutex(true, m_strConfigMutexName, out bRequireExclusivity);

                if (!bRequireExclusivity)
                {
                    try
                    {
                        // Exceptions from waiting are swallowed, so execution continues to the
                        // file access either way.
                        oConfigFileMutex.WaitOne();
                    }
                    catch
                    {
                    }
                }

                string strTemp = string.Empty;

                try
                {
                    using (Stream oStream = File.Open(m_strConfigFilePath, FileMode.Open, FileAccess.Read))
                    {
                        oConfig = (T)m_oSerializer.Deserialize(oStream);
                    }
                }
                finally
                {
                    if (oConfigFileMutex != null)
                    {
                        // Runs even if deserialisation throws, so a corrupt file does not keep
                        // other processes blocked.
                        oConfigFileMutex.ReleaseMutex();
                    }
                }

                // Re-serialised rather than kept as file text, so the cache and WriteConfig's
                // comparison use the same formatting.
                strTemp = GetAsString(oConfig);

                // Save to cache and remember modified time
                WriteToCache(strTemp, lFileDateTime);
            }
            else
            {
                using (StringReader oStringReader = new StringReader(strXml))
                {
                    // Deserialises a fresh object from the cache every time, so callers never
                    // share one instance.
                    oConfig = (T)m_oSerializer.Deserialize(oStringReader);
                }
            }
        }

        return oConfig;
    }

    /// <summary>
    /// Write the configuration to the file if it differs from the cached copy
    /// </summary>
    /// <returns>true if the file was written, false otherwise</returns>
    public bool WriteConfig(T oConfig)
    {
        bool bRet = false;
        bool bRequireExclusivity;

        string strXml = string.Empty;
        long lFileDateTime = 0;

        ReadFromCache(ref strXml, ref lFileDateTime);

        string strNewXml = GetAsString(oConfig);

        // A change is detected by comparing serialised XML text; an unchanged config returns false
        // without taking the mutex or touching the file.
        if (strXml.CompareTo(strNewXml) == 0)
        {
            // the file content is the same as is in the cache.
            return false;
        }

        Mutex oConfigFileMutex = new Mutex(true, m_strConfigMutexName, out bRequireExclusivity);

        if (!bRequireExclusivity)
        {
            try
            {
                oConfigFileMutex.WaitOne();
            }
            catch
            {
            }
        }

        FileInfo oFile = new FileInfo(m_strConfigFilePath);
        if (!Directory.Exists(oFile.Directory.FullName))
        {
            // Creates the per-user folder on the first save.
            Directory.CreateDirectory(oFile.Directory.FullName);
        }

        if (File.Exists(m_strConfigFilePath))
        {
            // Workaround to grant write permission
            File.SetAttributes(m_strConfigFilePath, FileAttributes.Normal); 
        }

        try
        {
            // FileMode.Create truncates an existing file, so a failure while serialising can leave
            // it partly written.
            using (Stream oStream = File.Open(m_strConfigFilePath, FileMode.Create, FileAccess.Write))
            {
                m_oSerializer.Serialize(oStream, oConfig);
                bRet = true;
            }

            // The timestamp is taken after the stream closes so it matches what ReadConfig will
            // later see and the cache is not needlessly reread.
            lFileDateTime = File.GetLastWriteTime(m_strConfigFilePath).ToFileTime();
            WriteToCache(strNewXml, lFileDateTime);
        }
        finally
        {
            if (oConfigFileMutex != null)
            {
                oConfigFileMutex.ReleaseMutex();
            }
        }

        return bRet;
    }

    /// <summary>
    /// Serialises to a UTF-16 StringWriter, so the XML declaration reads utf-16; it is used only
    /// for caching and comparison, never written to disk.
    /// </summary>
    private string GetAsString(T oConfig)
    {
        StringBuilder oXmlStringBuilder = new StringBuilder();

        string strRet = string.Empty;

        using (StringWriter oWriter = new StringWriter(oXmlStringBuilder))
        {
            m_oSerializer.Serialize(oWriter, oConfig);
            strRet = oXmlStringBuilder.ToString();
        }

        return strRet;
    }

    /// <summary>
    /// Read XML config data from the cache.
    /// </summary>
    /// <param name="strXml">XML string read (out)</param>
    /// <param name="fileDateTime">Last modified date time of the file (out)</param>
    private void ReadFromCache(ref string strXml, ref long fileDateTime)
    {
        m_oCacheLock.EnterReadLock();
        try
        {
            strXml = m_strXmlCached;
            fileDateTime = m_lFileDateTime;
        }
        finally
        {
            m_oCacheLock.ExitReadLock();
        }
    }

    /// <summary>
    /// Write XML config data to the cache.
    /// </summary>
    /// <param name="strXml">XML string to cache</param>
    /// <param name="fileDateTime">Last modified date time of the file</param>
    private void WriteToCache(string strXml, long fileDateTime)
    {
        m_oCacheLock.EnterWriteLock();

        try
        {
            m_strXmlCached = strXml;
            m_lFileDateTime = fileDateTime;
        }
        finally
        {
            m_oCacheLock.ExitWriteLock();
        }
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
        if (!m_bDisposed)
        {
            // Disposes only the per-instance lock; the static cache stays for other instances of
            // the same T.
            if (m_oCacheLock != null)
            {
                m_oCacheLock.Dispose();
            }
        }
            
        m_bDisposed = true;
    }
    #endregion
}
