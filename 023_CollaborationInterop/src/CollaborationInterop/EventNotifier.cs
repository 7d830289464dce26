/*
 * Defines the event-argument types and a notifier, created on first use, through which internal
 * code raises cloud-file-open, file-lock-state and connector-error events to outside subscribers.
 * Each Raise method first checks for subscribers, then builds the matching argument object and
 * invokes the delegate inside a try block that discards any exception. A throwing handler
 * therefore never reaches the raising code, but the remaining handlers in the same invocation list
 * are not called. Entitlement is a separate single-instance class whose Check returns true.
 */
using System;
using System.Collections.Generic;
using CollaborationUtils;

namespace CollaborationInterop
{
    public sealed class Entitlement
    {
        /// <summary>
        /// Private, so the object held by Instance is the only Entitlement that can exist.
        /// </summary>
        private Entitlement() { }

        public static Entitlement Instance { get; } = new Entitlement();

        private string userEmail = string.Empty;

        public bool Check()
        {
            return true;
        }
    }


    public class FileLockStateEventArgs
    {
        public FileLockStateEventArgs(string filePath, FileLockState state)
        {
            FilePath = filePath;
            State = state;
            // The short constructor leaves the owner empty and the time at DateTime.MinValue, so
            // handlers can tell that no owner details came with the event.
            LockOwner = "";
            LockTime = DateTime.MinValue;
        }
        
        public FileLockStateEventArgs(string filePath, FileLockState state, string owner, DateTime lockTime)
        {
            FilePath = filePath;
            State = state;
            LockOwner = owner;
            LockTime = lockTime;
        }
        
        public string FilePath { get; }
        public FileLockState State { get; }

        public string LockOwner { get; }
        public DateTime LockTime { get; }
    }

    public class CloudFileEventArgs
    {
        /// <summary>
        /// RelatedFiles keeps the caller's list object rather than a copy, so changes made to that
        /// list after the event are visible through these arguments.
        /// </summary>
        public CloudFileEventArgs(string filePath, List<string> relatedFiles)
        {
            FilePath = filePath;
            RelatedFiles = relatedFiles;
        }

        public string FilePath { get; }

        public List<string> RelatedFiles { get; }
    }

    public class DesktopConnectorErrorArgs
    {
        public DesktopConnectorErrorArgs(ReturnCode availability)
        {
            // Stores the code passed to RaiseDesktopConnectorError unchanged.
            Availablility = availability;
        }

        public ReturnCode Availablility { get; }
    }

    public class EventNotifier
    {
        /// <summary>
        /// Delegate for the cloud file open event notification.
        /// </summary>
        public delegate void CloudFileOpenEventHandler(object sender, CloudFileEventArgs e);

        public event CloudFileOpenEventHandler CloudFileOpen;

        /// <summary>
        /// Unlike CloudFileOpen, this delegate and the lock-state delegate take no sender, so
        /// handlers receive only the argument object.
        /// </summary>
        public delegate void DesktopConnectorErrorEventHandler(DesktopConnectorErrorArgs e);

        public event DesktopConnectorErrorEventHandler DesktopConnectorError;

        internal void RaiseDesktopConnectorError(ReturnCode errorCode)
        {
            if (DesktopConnectorError != null)
            {
                try
                {
                    DesktopConnectorError(new DesktopConnectorErrorArgs(errorCode));
                }
                catch (Exception)
                {
                    // nop, intentionally consume exceptions
                }
            }
        }

        /// <summary>
        /// Delegate for file lock state change.
        /// </summary>
        public delegate void FileLockStateChangedEventHandler(FileLockStateEventArgs e);

        ///
        /// The event delegator of the file lock state notification.
        ///
        public event FileLockStateChangedEventHandler FileLockStateChanged;

        /// <summary>
        /// Raises the file lock state change event.
        /// </summary>
        internal void RaiseFileLockStateChanged(
            string filePath,
            FileLockState lockState)
        {
            if (FileLockStateChanged != null)
            {
                try
                {
                    FileLockStateChanged(new FileLockStateEventArgs(filePath, lockState));
                }
                catch (Exception)
                {
                    // nop, intentionally consume exceptions
                }
            }
        }

        /// <summary>
        /// Overload used when the lock owner and lock time are known; it fills all four properties
        /// of the arguments instead of the defaults.
        /// </summary>
        internal void RaiseFileLockStateChanged(
            string filePath,
            FileLockState lockState,
            string lockOwner,
            DateTime lockTime)
        {
            if (FileLockStateChanged != null)
            {
                try
                {
                    FileLockStateChanged(new FileLockStateEventArgs(filePath, lockState, lockOwner, lockTime));
                }
                catch (Exception)
                {
                    // nop, intentionally consume exceptions
                }
            }
        }

        /// <summary>
        /// Raises the cloud file open event.
        /// </summary>
        internal void RaiseCloudFileOpen(string filePath, List<string> relatedFiles)
        {
            if (CloudFileOpen != null)
            {
                try
                {
                    // Only this event passes the notifier itself as sender.
                    CloudFileOpen(this, new CloudFileEventArgs(filePath, relatedFiles));
                }
                catch (Exception)
                {
                    // nop, intentionally consume exceptions
                }
            }
        }

        /// <summary>
        /// Created on the first read of Instance and reused afterwards; the private constructor
        /// below keeps other code from creating more notifiers.
        /// </summary>
        private static EventNotifier _instance = null;
        public static EventNotifier Instance => _instance ??= new EventNotifier();

        private EventNotifier() { }
    }
}
