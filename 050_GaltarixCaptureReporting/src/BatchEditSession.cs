/*
 * Forwards batch edit events, such as page and document creation, moves, splits, merges,
 * rejections and exports, to a reporting edit object. Each method first checks that this object
 * exists, so a session built with null ignores every call; this is how batches run when reporting
 * is off. Before forwarding, required ids are rewritten to braced GUID text by
 * CaptureObjectId.Format, and optional document ids go through FormatPossiblyNull, so null or
 * empty stays null. Page collections are reduced to their list of page ids.
 */
using Galtarix.Reporting.Integration;
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{  
  public class BatchEditSession : IBatchEditSession
  {
    /// <summary>
    /// Reporting edit object, or null when reporting is disabled; BatchSession.Close reads it
    /// directly to flush pending changes.
    /// </summary>
    internal readonly IEdit Implementation;

    internal BatchEditSession(IEdit edit)
    {
      Implementation = edit;
    }

    public void ChangeFormType(string docId)
    {
      if (Implementation != null)
      {
        // Format throws if docId is not a parseable GUID, so a malformed id fails here rather than
        // reaching the reporting layer.
        Implementation.ChangeFormType(CaptureObjectId.Format(docId));
      }
    }

    public void CreateDocument(string docId)
    {
      if (Implementation != null)
      {
        Implementation.CreateDocument(CaptureObjectId.Format(docId));
      }
    }

    public void DeleteDocument(string docId, IPageCollection pages)
    {
      if (Implementation != null)
      {
        // The pages argument must be this assembly's PageCollection; any other IPageCollection
        // makes the cast throw, and null makes the PageIds access throw.
        Implementation.DeleteDocument(CaptureObjectId.Format(docId), ((PageCollection) pages).PageIds);
      }
    }

    public void DeletePage(string pageId, string docId)
    {
      if (Implementation != null)
      {
        // docId is optional here: an empty string, for example, is passed on as null, while pageId
        // is still required.
        Implementation.DeletePage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
      }
    }

    public void ExportDocument(string docId, string exportName, string repositoryDocumentId)
    {
      if (Implementation != null)
      {
        Implementation.ExportDocument(CaptureObjectId.Format(docId), exportName, repositoryDocumentId);
      }
    }

    public void MergeDocument(string removedDocId, string remainingDocId, IPageCollection pages)
    {
      if (Implementation != null)
      {
        Implementation.MergeDocument(CaptureObjectId.Format(removedDocId), CaptureObjectId.Format(remainingDocId), ((PageCollection) pages).PageIds);
      }
    }

    public void MoveDocument(string docId, IPageCollection pages)
    {
      if (Implementation != null)
      {
        // Unlike MoveDocumentIn and MoveDocumentOut, this call accepts a null or empty document
        // id.
        Implementation.MoveDocument(CaptureObjectId.FormatPossiblyNull(docId), ((PageCollection) pages).PageIds);
      }
    }

    public void MoveDocumentIn(string docId, IPageCollection pages)
    {
      if (Implementation != null)
      {
        Implementation.MoveDocumentIn(CaptureObjectId.Format(docId), ((PageCollection) pages).PageIds);
      }
    }

    public void MoveDocumentOut(string docId, IPageCollection pages)
    {
      if (Implementation != null)
      {
        Implementation.MoveDocumentOut(CaptureObjectId.Format(docId), ((PageCollection) pages).PageIds);
      }
    }

    public void MovePage(string pageId, string destinationDocId)
    {
      if (Implementation != null)
      {
        // A null or empty destinationDocId reaches the reporting layer as null.
        Implementation.MovePage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(destinationDocId));
      }
    }

    public void MovePageIn(string pageId)
    {
      if (Implementation != null)
      {
        Implementation.MovePageIn(CaptureObjectId.Format(pageId));
      }
    }

    public void MovePageOut(string pageId)
    {
      if (Implementation != null)
      {
        Implementation.MovePageOut(CaptureObjectId.Format(pageId));
      }
    }

    public void RejectDocument(string docId, string rejectNote)
    {
      if (Implementation != null)
      {
        // RejectDocument accepts a missing docId, but UnrejectDocument below formats its id
        // strictly and throws on null or empty.
        Implementation.RejectDocument(CaptureObjectId.FormatPossiblyNull(docId), rejectNote);
      }
    }

    public void RejectPage(string pageId, string rejectNote, string docId)
    {
      if (Implementation != null)
      {
        Implementation.RejectPage(CaptureObjectId.Format(pageId), rejectNote, CaptureObjectId.FormatPossiblyNull(docId));
      }
    }

    public void ReplacePage(string pageId, string docId)
    {
      if (Implementation != null)
      {
        Implementation.ReplacePage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
      }
    }

    public void RotatePage(string pageId, string docId)
    {
      if (Implementation != null)
      {
        Implementation.RotatePage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
      }
    }

    public void ScanPage(string pageId, string docId)
    {
      if (Implementation != null)
      {
        Implementation.ScanPage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
      }
    }

    public void SplitDocument(string origDocId, string newDocId, IPageCollection pages)
    {
      if (Implementation != null)
      {
        // Both document ids are required; the page ids are those of the given pages, in collection
        // order.
        Implementation.SplitDocument(CaptureObjectId.Format(origDocId), CaptureObjectId.Format(newDocId), ((PageCollection) pages).PageIds);
      }
    }

    public void UnrejectDocument(string docId)
    {
      if (Implementation != null)
      {
        Implementation.UnrejectDocument(CaptureObjectId.Format(docId));
      }
    }

    public void UnrejectPage(string pageId, string docId)
    {
      if (Implementation != null)
      {
        Implementation.UnrejectPage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
      }
    }

    public bool IsInteractive
    {
      // Without a reporting object, both flags read false and writes are dropped.
      get { return Implementation == null ? false : Implementation.IsInteractive; }
      set { if (Implementation != null) Implementation.IsInteractive = value; }
    }

    public bool IsInstantTransfer
    {
      get { return Implementation == null ? false : Implementation.IsInstantTransfer; }
      set { if (Implementation != null) Implementation.IsInstantTransfer = value; }
    }
  }
}
