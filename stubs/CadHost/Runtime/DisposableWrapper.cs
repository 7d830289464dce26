// Stand-in for the CAD system: an API object that wraps a native one; here the "native pointer" is a handle of the managed object itself.
using System;
using System.Runtime.InteropServices;

namespace Autodesk.AutoCAD.Runtime
{
    public abstract class DisposableWrapper : IDisposable
    {
        private IntPtr unmanagedObject;

        protected DisposableWrapper()
        {
        }

        protected DisposableWrapper(IntPtr unmanagedPointer, bool autoDelete)
        {
            unmanagedObject = unmanagedPointer;
            AutoDelete = autoDelete;
        }

        /// <summary>The pointer that native code is handed: the one given at construction, else a handle of this object.</summary>
        public IntPtr UnmanagedObject
        {
            get
            {
                if (unmanagedObject == IntPtr.Zero)
                    unmanagedObject = GCHandle.ToIntPtr(GCHandle.Alloc(this, GCHandleType.Weak));
                return unmanagedObject;
            }
        }

        public bool AutoDelete { get; internal set; }

        public bool IsDisposed { get; private set; }

        public void Dispose()
        {
            IsDisposed = true;
        }
    }
}
