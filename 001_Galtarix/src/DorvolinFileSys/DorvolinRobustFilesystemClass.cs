using System;
using System.IO;
using System.Threading;

namespace Galtarix.DorvolinFileSys
{
    /// <summary>
    /// Retries a file operation while one of its files is held by another process (a
    /// sharing violation), up to a number of tries with a pause between them. Other errors
    /// (a missing folder, no rights) are not retried.
    /// </summary>
    public class DorvolinRobustFilesystemClass : DorvolinRobustFilesystem
    {
        private const int c_nMaxRetries = 20;
        private const int c_nRetryDelayMs = 250;

        private string m_strSourceFile = "";
        private string m_strDestFile = "";
        private int m_nRetries;

        public virtual void OperationStart(string strSourceFile, string strDestFile)
        {
            m_strSourceFile = strSourceFile ?? "";
            m_strDestFile = strDestFile ?? "";
            m_nRetries = 0;
        }

        public virtual bool OperationNeedsRetry(bool bWait)
        {
            if (m_nRetries >= c_nMaxRetries ||
                !(IsHeld(m_strSourceFile, FileAccess.Read) || IsHeld(m_strDestFile, FileAccess.Write)))
            {
                return false;
            }

            m_nRetries++;
            if (bWait)
            {
                Thread.Sleep(c_nRetryDelayMs);
            }
            return true;
        }

        public virtual void DeleteFile(string strFile, bool bRaiseErrors)
        {
            OperationStart("", strFile);
            while (true)
            {
                try
                {
                    File.Delete(strFile);
                    return;
                }
                catch (Exception)
                {
                    if (!OperationNeedsRetry(true))
                    {
                        if (bRaiseErrors)
                        {
                            throw;
                        }
                        return;
                    }
                }
            }
        }

        /// <summary>True when the file exists and cannot be opened for the access because another handle holds it.</summary>
        private static bool IsHeld(string strFile, FileAccess eAccess)
        {
            if (strFile.Length == 0 || !File.Exists(strFile))
            {
                return false;
            }

            try
            {
                using (new FileStream(strFile, FileMode.Open, eAccess, FileShare.Read))
                {
                }
                return false;
            }
            catch (IOException)
            {
                return true;
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
        }
    }
}
