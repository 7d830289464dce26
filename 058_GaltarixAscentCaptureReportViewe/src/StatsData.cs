/*
 * Deletes statistics records through stored procedures, either all at once or up to a cutoff date
 * in batches. DeleteThrough first counts the records to delete, then deletes them. With an owner
 * window, each step is handed to a WaitForm that shows progress and can cancel; without one, both
 * steps run on the calling thread. The worker methods store any COMException in
 * m_oBackgroundException instead of throwing, and the public methods rethrow it after each step.
 * Deletion walks six procedures in order, committing one transaction per batch, and stops on
 * cancel, timeout, nothing left, or a batch that deletes nothing.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using System.Runtime.InteropServices;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.CaptureDataObjects;
using Galtarix.ObroVia;

using WaitFormEx2 = Galtarix.AscentCapture.UserInterface.WaitForm;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for StatsData.
	/// </summary>
	public class StatsData
	{
    /// <summary>
    /// Set by OnCancel through the wait form's CancelEvent and checked before and between delete
    /// batches.
    /// </summary>
    private bool m_bCancel = false;
    private bool m_bInteractiveMode = false;

    /// <summary>
    /// Defaults only; DeleteThrough replaces both with clamped arguments.
    /// </summary>
    private int m_nRecordsPerCall = 2;
    private int m_nRecordsPerStep = 5;
    private int m_nTotalRecordsToDelete = 0;

    /// <summary>
    /// Set when the object is created, so ElapsedTime runs from construction, not from a delete
    /// call.
    /// </summary>
    private DateTime m_dtmStart = DateTime.Now;
    private DateTime m_dtmDeleteThrough;
    private int m_nDeleteTimeout;

    private Exception m_oBackgroundException;

    public event WaitForm.UpdateProgressEventHandler UpdateProgressEvent;

    #region Public Functions
    /// <summary>
    /// Runs one procedure with no progress or cancel wiring.
    /// </summary>
    public void DeleteAll(IWin32Window frmOwner)
    {
      using (WaitFormEx2 frmWait = new WaitFormEx2())
      {
        ThreadStart oStart = new ThreadStart(this.DeleteAllRecords);

        frmWait.ShowDialog(frmOwner, oStart);

        ThrowBackgroundException();
      }
    }

    /// <summary>
    /// Clamping gives: a negative timeout becomes 0 (no limit); per-call size is kept in 1..1000,
    /// so 5000 becomes 1000 and 0 becomes 1; step size is kept in 1..500.
    /// </summary>
    public void DeleteThrough(IWin32Window frmOwner, DateTime dtmThrough, int nDeleteTimeout, int nRecordsPerCall, int nRecordsPerStep)
    {
      DorvolinConfig oConfig = new DorvolinConfig();
      oConfig.Password = "<password>";

      m_dtmDeleteThrough = dtmThrough;
      m_nDeleteTimeout = Math.Max(0, nDeleteTimeout);
      m_nRecordsPerCall = Math.Max(1, Math.Min(1000, nRecordsPerCall));
      m_nRecordsPerStep = Math.Max(1, Math.Min(500, nRecordsPerStep));

      if (frmOwner != null)
      {
        m_bInteractiveMode = true;

        using (WaitFormEx2 frmWait = new WaitFormEx2())
        {
          // interactive, show wait form.
          frmWait.CancelEvent += new EventHandler(this.OnCancel);
          WaitForm.UpdateProgressEventHandler oHandler = new WaitForm.UpdateProgressEventHandler(frmWait.OnUpdateProgress);
          this.UpdateProgressEvent += oHandler;

          // Count the records.
          ThreadStart oCountStart = new ThreadStart(CountRecordsThrough);
          frmWait.ShowDialog(frmOwner, oCountStart);
          ThrowBackgroundException();

          // The count from the first step becomes the progress bar's maximum.
          frmWait.MaxValue = m_nTotalRecordsToDelete;

          // Delete the records.
          ThreadStart oDeleteStart = new ThreadStart(DeleteRecordsThrough);
          frmWait.ShowDialog(frmOwner, oDeleteStart);
          ThrowBackgroundException();

          this.UpdateProgressEvent -= oHandler;
        }
      }
      else
      {
        // not interactive no wait form.
        m_bInteractiveMode = false;

        // Without a wait form both steps run on the calling thread.
        CountRecordsThrough();
        ThrowBackgroundException();

        DeleteRecordsThrough();
        ThrowBackgroundException();
      }
    }

    public TimeSpan ElapsedTime
    {
      get
      {
        return (DateTime.Now - m_dtmStart);
      }
    }

    public void OnCancel(object sender, EventArgs e)
    {
      m_bCancel = true;
    }
    #endregion

    #region Private Functions
    private void ThrowBackgroundException()
    {
      if (m_oBackgroundException != null)
      {
        throw m_oBackgroundException;
      }
    }

    private void DeleteAllRecords()
    {
      try
      {
        // Cleared first so a failure from an earlier step does not resurface.
        m_oBackgroundException = null;

        using (KdoDatabaseWrap oDb = new KdoDatabaseWrap())
        {
          using (KdoCommandWrap oCmd = oDb.GetNewCommand("procDeleteAllStats"))
          {
            oCmd.Execute(false);
          }
        }
      }
      catch (COMException ex)
      {
        m_oBackgroundException = ex;
      }
    }

    private void CountRecordsThrough()
    {
      try
      {
        m_oBackgroundException = null;

        using (KdoDatabaseWrap oDb = new KdoDatabaseWrap())
        {
          using (KdoCommandWrap oCmd = oDb.GetNewCommand("procCountStatsRecords"))
          {
            IKdoLib.KdoParameter oDateParam = oCmd.AddParameter("ThruDate", m_dtmDeleteThrough, 0);
            
            using (new KcParameter(ref oDateParam))
            {
              IKdoLib.KdoRecordset oRs = oCmd.OpenRecordset();

              using (new KcRecordset(ref oRs))
              {
                // The count is the first field of the returned recordset.
                m_nTotalRecordsToDelete = oRs.get_FieldValueLong(0);
              }
            }
          }
        }
      }
      catch (COMException ex)
      {
        m_oBackgroundException = ex;
      }
    }

    private void DeleteRecordsThrough()
    {
      // A cancel during counting skips deletion entirely.
      if (m_bCancel == true)
      {
        return;
      }

      // Each run logs to its own temp file named DeleteStats_ plus a yyyyMMddHHmmss timestamp.
      String strLogFile = Path.Combine(Path.GetTempPath(), String.Format("DeleteStats_{0}.log", DateTime.Now.ToString("yyyyMMddHHmmss")));

      try
      {
        m_oBackgroundException = null;

        using (KdoDatabaseWrap oDb = new KdoDatabaseWrap())
        {
          int nDeletedRecords = 0;
          int nTotalDeleted = 0;
          int nMaxRecordsPerCall = m_nRecordsPerCall;
          // One remaining count spans all six procedures, so once their deletions sum to the
          // counted total, later procedures are skipped.
          int nRecordsLeft = m_nTotalRecordsToDelete;

          // A timeout of 0 means no deadline; 300 means five minutes from now, checked only
          // between batches.
          DateTime dtmEnd = m_nDeleteTimeout == 0 ? DateTime.MaxValue : DateTime.Now.AddSeconds(m_nDeleteTimeout);

          ReportViewerRes.LogDeleteStats(strLogFile, String.Format(ReportViewerRes.LoadString("DeleteStatsLog"), m_nTotalRecordsToDelete.ToString("N0")));

          String[] rgarrProcs = new String[]
          { "procDeleteStatsBatchModule",
            "procDeleteStatsBatchModule2",
            "procDeleteStatsBatch",
            "procDeleteStatsModuleLaunch",
            "procDeleteStatsFormType",
            "procDeleteStatsAdministrative" };

          for (int i = 0; i < rgarrProcs.Length; i++)
          {
            // Start delete batches at the specified size.
            m_nRecordsPerCall = nMaxRecordsPerCall;
            // Primed above zero so the loop is entered for each procedure; the size resets because
            // the loop below may have changed it.
            nDeletedRecords = m_nRecordsPerCall;

            while (m_bCancel == false
                && nRecordsLeft > 0 
                && dtmEnd.CompareTo(DateTime.Now) >= 0
                && nDeletedRecords > 0 )
            {
              // Start a transaction
              oDb.BeginTransaction();

              DateTime dtmStart = DateTime.Now;

              // Delete the records through the cutoff date.
              DeleteRecordsFromCommand(oDb, rgarrProcs[i], out nDeletedRecords);

              // Record the total.
              nTotalDeleted += nDeletedRecords;

              // Adjust the batch size depending on how long it took.
              if (!m_bInteractiveMode)
              {
                // Only runs without a wait form; with size 100 and step 5, a batch under five
                // seconds raises the size to 105, a slower one lowers it to 95, and a size not
                // above the step is left unchanged so it stays positive.
                if ((DateTime.Now - dtmStart).TotalSeconds < 5)
                {
                  m_nRecordsPerCall += m_nRecordsPerStep;
                }
                else if (m_nRecordsPerCall > m_nRecordsPerStep)
                {
                  m_nRecordsPerCall -= m_nRecordsPerStep;
                }
              }

              // See how many records are left.
              nRecordsLeft = m_nTotalRecordsToDelete - nTotalDeleted;

              // Update the progress form.
              if (m_bInteractiveMode && (UpdateProgressEvent != null))
              {
                // Sends the running total, which the wait form measures against the MaxValue set
                // from the count.
                UpdateProgressEvent(nTotalDeleted);
              }

              // Commit the transaction
              oDb.CommitTransaction();

              // log the progress.
              ReportViewerRes.LogDeleteStats(strLogFile, String.Format(ReportViewerRes.LoadString("DeleteStatsLog"), nRecordsLeft.ToString("N0")));
            }
          }
        }
      }
      catch (COMException ex)
      {
        // Only COM errors are stored; other exceptions propagate out of the worker.
        m_oBackgroundException = ex;
      }
    }

    /// <summary>
    /// Delete the statistics recorods through the cutoff date.
    /// </summary>
    private void DeleteRecordsFromCommand(KdoDatabaseWrap oDb, String strCommand, out int nDeletedRecords)
    {
      // Must be assigned before the command runs because it is an out parameter.
      nDeletedRecords = 0;

      using (KdoCommandWrap oCmd = oDb.GetNewCommand(strCommand))
      {
        IKdoLib.KdoParameter oDateParam = oCmd.AddParameter("ThruDate", m_dtmDeleteThrough, 0);
        using (new KcParameter(ref oDateParam))
        {
          // Uses the current, possibly adjusted, batch size, so an adjustment takes effect on the
          // next call.
          IKdoLib.KdoParameter oRowDeleteParam = oCmd.AddParameter("RowDelete", m_nRecordsPerCall, 0);
          using (new KcParameter(ref oRowDeleteParam))
          {
            // Output parameter through which the procedure reports how many rows it removed.
            IKdoLib.KdoParameter oDeletedRowsParam = oCmd.AddParameter("DeletedRows", 0, 0, IKdoLib.ParameterType.KDOPRM_TYPE_LONG);

            using (new KcParameter(ref oDeletedRowsParam))
            {
              oCmd.Execute(false);

              // Get the number of deleted records.
              nDeletedRecords = Math.Max(0, (Int32)oDeletedRowsParam.Value);
            }
          }
        }
      }
    }
    #endregion
	}
}
