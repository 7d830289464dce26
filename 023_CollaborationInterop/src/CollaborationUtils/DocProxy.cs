/*
 * Downgrades how an AutoCAD document is held open, holding the document lock and clearing its
 * modification flag during the downgrade, then restoring that flag. DocProxy lazily creates one
 * shared IDocProxy and lets callers replace it, so the virtual method can be overridden.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;

namespace CollaborationUtils
{
    public class IDocProxy
    {
        public virtual void DowngradeDocOpen(Document doc)
        {
            using var _ = doc.LockDocument();
            // Saves the current modification flag so PopDbmod can restore it once the downgrade is
            // done.
            doc.PushDbmod();
            if(Utils.GetDbmodFromDocument(doc) != 0)
            {
                Utils.SetDbmod(0, doc.Database);
            }
            doc.DowngradeDocOpen(false);
            doc.PopDbmod();
        }
    }

    public static class DocProxy
    {
        private static IDocProxy? _instance;

        public static IDocProxy Instance
        {
            get
            {
                _instance ??= new IDocProxy();
                return _instance;
            }
            set => _instance = value;
        }
    }
}
