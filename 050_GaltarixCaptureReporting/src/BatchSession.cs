/*
 * Connects one reporting batch session to its edit session and closes the batch. The constructor
 * gets the edit session, sets its interactive and instant-transfer flags, and wraps it. When
 * reporting is off, both fields stay null, GetEditSession returns null and Close does nothing.
 */
using System;
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{  
  public class BatchSession : IBatchSession
  {
    private readonly Galtarix.Reporting.Integration.IBatchSession Implementation;
    private readonly IBatchEditSession EditImplementation;

    internal BatchSession(Galtarix.Reporting.Integration.IBatchSession batchSession, bool interactive)
    {
      Implementation = batchSession;
      if (batchSession != null)
      {
        var reportingEditSession = batchSession.GetEditSession();
        // Instant transfer copies the flag read back from the edit session, so it follows whatever
        // value the reporting layer kept, not just the argument.
        reportingEditSession.IsInteractive = interactive;
        reportingEditSession.IsInstantTransfer = reportingEditSession.IsInteractive;

        EditImplementation = new BatchEditSession(reportingEditSession);
      }
    }

    public void Close(BatchState state, IBatchFieldCollection batchFields, IPageCollection loosePages, IDocumentCollection documents)
    {
      if (Implementation != null)
      {
        var edit = ((BatchEditSession) EditImplementation).Implementation;
        // When instant transfer is off, SendPendingChanges runs before the batch is closed, so the
        // edits go out first and the close follows.
        if (!edit.IsInstantTransfer) edit.SendPendingChanges();

        // Null collections are passed as null; non-null ones must be this assembly's concrete
        // collection types, or the casts throw.
        Implementation.Close(
          AbsStateToReportingState(state),
          loosePages == null ? null : ((PageCollection)loosePages).Implementation,
          documents == null ? null : ((DocumentCollection) documents).Implementation,
          batchFields == null ? null : ((BatchFieldCollection) batchFields).Implementation);
      }
    }

    /// <summary>
    /// Maps each public state to the reporting state of the same name, except Validated, which
    /// becomes Transferred; any other value, such as an undefined integer cast to BatchState,
    /// throws ArgumentException.
    /// </summary>
    private static Galtarix.Reporting.Integration.BatchState AbsStateToReportingState(BatchState state)
    {
      switch (state)
      {
          case BatchState.InteractiveScanning:
              return Galtarix.Reporting.Integration.BatchState.InteractiveScanning;
          case BatchState.Completed:
              return Galtarix.Reporting.Integration.BatchState.Completed;
          case BatchState.Rejected:
              return Galtarix.Reporting.Integration.BatchState.Rejected;
          case BatchState.BackgroundScanning:
              return Galtarix.Reporting.Integration.BatchState.BackgroundScanning;
          case BatchState.Deleted:
              return Galtarix.Reporting.Integration.BatchState.Deleted;
          case BatchState.Archived:
              return Galtarix.Reporting.Integration.BatchState.Archived;
          case BatchState.Recognized:
              return Galtarix.Reporting.Integration.BatchState.Recognized;
          case BatchState.Validated:
              return Galtarix.Reporting.Integration.BatchState.Transferred;
          default:
              throw new ArgumentException(state.ToString());
      }
    }

    public IBatchEditSession GetEditSession()
    {
      return EditImplementation;
    }
  }
}
