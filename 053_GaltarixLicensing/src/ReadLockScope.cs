/*
 * Enters a read lock on construction and exits it on Dispose, for use in a using block.
 */
using System;
using System.Threading;

namespace Galtarix.Licensing
{
    internal class ReadLockScope : IDisposable
    {
        private readonly ReaderWriterLockSlim readLock;

        internal ReadLockScope(ReaderWriterLockSlim readLock)
        {
            this.readLock = readLock;
            this.readLock.EnterReadLock();
        }

        public void Dispose()
        {
            // IsReadLockHeld is checked per thread, so a second Dispose does nothing.
            if (readLock != null && readLock.IsReadLockHeld)
            {
                readLock.ExitReadLock();
            }
        }
    }
}
