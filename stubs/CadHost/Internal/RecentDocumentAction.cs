// Stand-in for the CAD system: the actions of the recent-drawings list: open a drawing, or open it read-only.
namespace Autodesk.AutoCAD.Internal
{
    public sealed class RecentDocumentAction
    {
        private readonly bool readOnly;

        private RecentDocumentAction(bool readOnly)
        {
            this.readOnly = readOnly;
        }

        public static class Collection
        {
            public static RecentDocumentAction Open { get; } = new RecentDocumentAction(false);
            public static RecentDocumentAction OpenReadOnly { get; } = new RecentDocumentAction(true);
        }

        /// <summary>Opens the drawing; false when it can't be opened.</summary>
        public bool Execute(string path)
        {
            try
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(path, readOnly);
                return true;
            }
            catch (System.Exception ex) when (ex is System.IO.IOException || ex is System.UnauthorizedAccessException || ex is Autodesk.AutoCAD.Runtime.Exception)
            {
                return false;
            }
        }
    }
}
