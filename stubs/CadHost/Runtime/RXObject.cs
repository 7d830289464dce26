// Stand-in for the CAD system: the root of its runtime classes. A protocol extension that an object
// answers to (QueryX) is handed over as a pointer: here a GC handle of the managed object.
using System;
using System.Runtime.InteropServices;

namespace Autodesk.AutoCAD.Runtime
{
    public abstract class RXObject : DisposableWrapper
    {
        protected RXObject()
        {
        }

        protected RXObject(IntPtr unmanagedPointer, bool autoDelete)
            : base(unmanagedPointer, autoDelete)
        {
        }

        /// <summary>The runtime class of the object.</summary>
        public RXClass GetRXClass() => RXClass.For(GetType());

        /// <summary>The runtime class of an API type.</summary>
        public static RXClass GetClass(Type type) => RXClass.For(type);

        /// <summary>The object that the pointer (from QueryX) stands for.</summary>
        public static RXObject Create(IntPtr unmanagedPointer, bool autoDelete)
        {
            return unmanagedPointer == IntPtr.Zero ? null : GCHandle.FromIntPtr(unmanagedPointer).Target as RXObject;
        }

        internal IntPtr Pointer
        {
            get
            {
                if (pointer == IntPtr.Zero)
                    pointer = GCHandle.ToIntPtr(GCHandle.Alloc(this));
                return pointer;
            }
        }

        private IntPtr pointer;
    }
}
