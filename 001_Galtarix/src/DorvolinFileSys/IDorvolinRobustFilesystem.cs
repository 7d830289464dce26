using System;

namespace Galtarix.DorvolinFileSys
{
    /// <summary>
    /// File operations that allow for contention: another process may hold a file for a
    /// moment while it is read, written or deleted.
    /// </summary>
    public interface IDorvolinRobustFilesystem
    {
        /// <summary>Starts an operation that reads the source file and writes the destination file (either may be "").</summary>
        void OperationStart(string strSourceFile, string strDestFile);

        /// <summary>
        /// Tells, after a try of the operation, whether to try it again: true while one of its
        /// files is held by another process and the tries are not used up.
        /// </summary>
        bool OperationNeedsRetry(bool bWait);

        /// <summary>Deletes the file, retrying while it is held; raises the last error only when asked to.</summary>
        void DeleteFile(string strFile, bool bRaiseErrors);
    }
}
