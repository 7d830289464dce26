using System;
using Autodesk.AutoCAD.Internal;
using AppHomeInterop.Resources;

namespace Autodesk.AutoCAD.Internal
{
    internal static class BuildInfo
    {
        /// <summary>
        /// The native database module name is fixed here and must match the host application's file
        /// name.
        /// </summary>
        public const String DllName_AcDb = "acdb25.dll";
    }
}

namespace CollaborationInterop
{
    /// <summary>
    /// Lock states reported for a file; LocalFile is 0, and the rest follow in declaration order,
    /// so inserting a member shifts every later value.
    /// </summary>
    public enum FileLockState
    {
        //If this is a local file
        LocalFile = 0,
        // If this is a DC file and is locked by the current user
        CloudLockByMe,
        // If current user locked the file on other locations
        CloudLockByMeOnOtherLocation,
        // If this is a DC file and is locked by others
        CloudLockByOthers,
        // If the DC file is not locked yet
        CloudNotLocked,
        // If we cant lock this DC file
        CloudLockFail,
        // If lock status is unknown
        CloudLockError,
        // If current user unlocks the file
        CloudUnLock
    }

}
