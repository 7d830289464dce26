/*
 * Holds a ReaderWriterLockSlim write lock from construction until Dispose, for use in a using
 * block; Dispose releases it only while the current thread holds it.
 */
using System;
using System.Threading;

namespace Galtarix.Licensing
{
    class WriteLockScope : IDisposable
    {
        private readonly ReaderWriterLockSlim _wLock;

        internal WriteLockScope(ReaderWriterLockSlim writeLock)
        {
            _wLock = writeLock;
            _wLock.EnterWriteLock();
        }

        public void Dispose()
        {
            if (_wLock != null && _wLock.IsWriteLockHeld)
            {
                _wLock.ExitWriteLock();
            }
        }
    }
}
