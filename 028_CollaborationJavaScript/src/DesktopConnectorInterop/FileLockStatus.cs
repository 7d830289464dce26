using System;

namespace DesktopConnectorInterop
{
    /// <summary>
    /// This class represent a file lock status (Autodesk.DesktopConnector.API.LockStatus) description
    /// </summary>
    public class FileLockStatus
    {
        /// <summary>
        /// Every property dereferences LockStatus, so an instance made with this constructor throws
        /// on any property access.
        /// </summary>
        public FileLockStatus()
        {
        }

        public FileLockStatus(Autodesk.DesktopConnector.API.LockStatus lockStatus)
        {
            LockStatus = lockStatus;
        }

        /// <summary>
        /// Get access to the lock status [METype]
        /// </summary>
        public Autodesk.DesktopConnector.API.LockStatus LockStatus { get; private set; }

        /// <summary>
        /// Get the lock state
        /// </summary>
        public virtual Autodesk.DesktopConnector.API.LockState State
        {
            get { return LockStatus.State; }
        }

        /// <summary>
        /// Get the lock owner
        /// </summary>
        public virtual string LockOwner
        {
            get { return LockStatus.LockOwner; }
        }

        /// <summary>
        /// Get the lock time
        /// </summary>
        public virtual DateTime LockTime
        {
            get { return LockStatus.LockTime; }
        }

        /// <summary>
        /// Get if the item can be lock [METype]
        /// </summary>
        public virtual Autodesk.DesktopConnector.API.FeatureAvailability CanLock
        {
            get { return LockStatus.CanLock; }
        }
    }
}
