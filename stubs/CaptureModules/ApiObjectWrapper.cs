// Stands in for the capture modules' wrapper that releases one of their managed API objects at the
// end of a using block: an object that is IDisposable is disposed, others are left alone.
using System;

namespace Galtarix.Capture.CaptureModule
{
    public sealed class ApiObjectWrapper<T> : IDisposable
    {
        public ApiObjectWrapper(T oObject)
        {
            WrappedObject = oObject;
        }

        public T WrappedObject { get; }

        public void Dispose()
        {
            (WrappedObject as IDisposable)?.Dispose();
        }
    }
}
