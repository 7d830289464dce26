/*
 * Gives COM clients a batch edit session whose document and page events are forwarded to a
 * reporting-side edit session supplied at construction. When that object is null, every event
 * method does nothing and both flags read as false, so callers can use the same code whether or
 * not reporting is active. Methods that take a page collection unwrap it to the reporting-side
 * collection before forwarding, which requires the concrete PageCollection class.
 */
using System;

namespace Galtarix.Capture.ReportingCom
{
    using System.Runtime.InteropServices;
    using Interfaces;

    /// <summary>
    /// The only constructor is internal, so instances are made inside this assembly, as
    /// BatchSession does. Activating the ProgId from COM finds no public parameterless constructor
    /// to call.
    /// </summary>
    [ProgId("Galtarix.Capture.ReportingCom.BatchEditSession")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("D959483D-F258-41CC-874F-1C380AA9185C")]
    public class BatchEditSession : IBatchEditSession
    {
        /// <summary>
        /// Null when the batch session had no reporting session, and every member checks it before
        /// use. Being readonly, it cannot be attached later.
        /// </summary>
        internal readonly Galtarix.Capture.Reporting.Interfaces.IBatchEditSession Implementation;

        internal BatchEditSession(Galtarix.Capture.Reporting.Interfaces.IBatchEditSession edit)
        {
            this.Implementation = edit;
        }

        /// <summary>
        /// Each single-call event forwards its ids unchanged and returns silently when no reporting
        /// session exists, so a client cannot tell a skipped call from a recorded one.
        /// </summary>
        public void ChangeFormType(string docId)
        {
            if (Implementation != null)
                Implementation.ChangeFormType(docId);
        }

        public void CreateDocument(string docId)
        {
            if (Implementation != null)
                Implementation.CreateDocument(docId);
        }

        public void DeleteDocument(string docId, IPageCollection pages)
        {
            if (Implementation != null)
            {
                // The cast sits inside the null check, so with no reporting session even a wrong
                // pages type is ignored. Otherwise pages must be a PageCollection, and a null
                // pages passes the cast and then throws when Implementation is read.
                PageCollection pageCollection = (PageCollection) pages;
                Implementation.DeleteDocument(docId, pageCollection.Implementation);
            }
        }

        public void DeletePage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.DeletePage(pageId, docId);
        }

        public void ExportDocument(string docId, string exportName, string repositoryDocumentId)
        {
            if (Implementation != null)
                Implementation.ExportDocument(docId, exportName, repositoryDocumentId);
        }

        /// <summary>
        /// The removed document id comes before the remaining one, and the order is forwarded as
        /// given.
        /// </summary>
        public void MergeDocument(string removedDocId, string remainingDocId, IPageCollection pages)
        {
            if (Implementation != null)
            {
                PageCollection pageCollection = (PageCollection) pages;
                Implementation.MergeDocument(removedDocId, remainingDocId, pageCollection.Implementation);
            }
        }

        public void MoveDocument(string docId, IPageCollection pages)
        {
            if (Implementation != null)
            {
                PageCollection pageCollection = (PageCollection) pages;
                Implementation.MoveDocument(docId, pageCollection.Implementation);
            }
        }

        public void MoveDocumentIn(string docId, IPageCollection pages)
        {
            if (Implementation != null)
            {
                PageCollection pageCollection = (PageCollection) pages;
                Implementation.MoveDocumentIn(docId, pageCollection.Implementation);
            }
        }

        public void MoveDocumentOut(string docId, IPageCollection pages)
        {
            if (Implementation != null)
            {
                PageCollection pageCollection = (PageCollection) pages;
                Implementation.MoveDocumentOut(docId, pageCollection.Implementation);
            }
        }

        public void MovePage(string pageId, string destinationDocId)
        {
            if (Implementation != null)
                Implementation.MovePage(pageId, destinationDocId);
        }

        public void MovePageIn(string pageId)
        {
            if (Implementation != null)
                Implementation.MovePageIn(pageId);
        }

        public void MovePageOut(string pageId)
        {
            if (Implementation != null)
                Implementation.MovePageOut(pageId);
        }

        public void RejectDocument(string docId, string rejectNote)
        {
            if (Implementation != null)
                Implementation.RejectDocument(docId, rejectNote);
        }

        /// <summary>
        /// Unlike RejectDocument, this puts the note between the page id and the document id, so
        /// positional COM callers must follow this order.
        /// </summary>
        public void RejectPage(string pageId, string rejectNote, string docId)
        {
            if (Implementation != null)
                Implementation.RejectPage(pageId, rejectNote, docId);
        }

        public void ReplacePage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.ReplacePage(pageId, docId);
        }

        public void RotatePage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.RotatePage(pageId, docId);
        }

        public void ScanPage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.ScanPage(pageId, docId);
        }

        /// <summary>
        /// The original document id comes first, then the new one, then the pages; the same cast
        /// rules as DeleteDocument apply.
        /// </summary>
        public void SplitDocument(string origDocId, string newDocId, IPageCollection pages)
        {
            if (Implementation != null)
            {
                PageCollection pageCollection = (PageCollection) pages;
                Implementation.SplitDocument(origDocId, newDocId, pageCollection.Implementation);
            }
        }

        public void UnrejectDocument(string docId)
        {
            if (Implementation != null)
                Implementation.UnrejectDocument(docId);
        }

        public void UnrejectPage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.UnrejectPage(pageId, docId);
        }

        /// <summary>
        /// Without a reporting session the setter drops the value and the getter returns false, so
        /// writing true and reading it back gives false.
        /// </summary>
        public bool IsInteractive
        {
            get
            {
                if (Implementation == null)
                    return false;
                return Implementation.IsInteractive;
            }
            set
            {
                if (Implementation != null)
                    Implementation.IsInteractive = value;
            }
        }

        /// <summary>
        /// Uses the same fallback as IsInteractive: false both when the flag was never set and when
        /// there is nothing to forward to.
        /// </summary>
        public bool IsInstantTransfer
        {
            get
            {
                if (Implementation == null)
                    return false;
                return Implementation.IsInstantTransfer;
            }
            set
            {
                if (Implementation != null)
                    Implementation.IsInstantTransfer = value;
            }
        }
    }
}
