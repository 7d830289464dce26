// Stand-in for the CAD system: an object of the runtime class system.
namespace Autodesk.AutoCAD.Runtime
{
    public abstract class RXObject : DisposableWrapper
    {
        protected RXObject()
        {
        }

        protected RXObject(System.IntPtr unmanagedPointer, bool autoDelete)
            : base(unmanagedPointer, autoDelete)
        {
        }

        /// <summary>The runtime class of the object.</summary>
        public RXClass GetRXClass() => RXClass.For(GetType());

        /// <summary>The runtime class of an API type.</summary>
        public static RXClass GetClass(System.Type type) => RXClass.For(type);
    }
}
