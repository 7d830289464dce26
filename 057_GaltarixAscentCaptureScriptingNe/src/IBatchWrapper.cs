/*
 * Disposable wrapper that exposes a batch as an untyped object, along with its runtime Type and a
 * managed-scripting flag.
 */
using Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    internal interface IBatchWrapper : System.IDisposable
    {
        /// <summary>
        /// Batch object
        /// </summary>
        object Batch { get; }

        System.Type Type { get; }

        bool IsManagedScripting { get; }
    }
}
