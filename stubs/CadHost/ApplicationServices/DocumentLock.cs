// Stand-in for the CAD system: a lock of a document while a dialog changes it; the stand-in runs one
// command at a time, so the lock only marks the span.
using System;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentLock : IDisposable
    {
        internal DocumentLock()
        {
        }

        public void Dispose()
        {
        }
    }
}
