/*
 * Opens and closes the reporting session for a running module, and creates or opens batch sessions
 * under it. OpenSession must run first: it stores the session info and builds the session type
 * that CreateBatch and OpenBatch read, and calling them earlier fails on null fields. When
 * reporting is disabled, no reporting session is opened, and batches get BatchSession objects that
 * ignore every call.
 */
using System;
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{  
  public class RuntimeSession : IRuntimeSession
  {
    private Galtarix.Reporting.Integration.ISession Implementation;
    private Galtarix.Reporting.Integration.ISessionType SessionType;

    private ISessionInfo _sessionInfo;

    // open reporting session
    public void OpenSession(ISessionInfo info)
    {
      _sessionInfo = info;

      SessionType = Galtarix.Reporting.Integration.Reporting.CreateSessionType();
      SessionType.IsAutomaticClassification = false;
      SessionType.IsCorrection = false;
      SessionType.IsRecognition = false;
      SessionType.IsValidation = false;
      // The session type is filled in even when reporting is off, because CreateBatch and
      // OpenBatch still read IsAttended from it.
      SessionType.IsAttended = info.IsInteractive;

      // Module ids are compared case-insensitively, so INDEX.EXE, for example, sets validation;
      // any other module leaves every task flag false, and a null ModuleId throws.
      switch (info.ModuleId.ToLower())
      {
        case "index.exe": SessionType.IsValidation = true; break;
        case "fp.exe": SessionType.IsRecognition = true; break;
      }

      if (!_sessionInfo.ReportingEnabled) return;
      
      // This reporting instance can take care of only one RuntimeSession at a time
      Implementation = Galtarix.Reporting.Integration.Reporting.Open(((SessionInfo) _sessionInfo).Implementation);
    }


    public void CloseSession()
    {
      if (_sessionInfo == null || !_sessionInfo.ReportingEnabled || Implementation == null)
        return;
      try
      {
        // Failures while closing are swallowed, and Implementation is cleared either way, so a
        // later CloseSession returns early.
        Galtarix.Reporting.Integration.Reporting.Close();
      }
      catch { }
      Implementation = null;
    }

    public IBatchSession CreateBatch(IBatchInfo info)
    {
      IBatchSession session = null;

      if (_sessionInfo.ReportingEnabled && Implementation != null)
      {
        session = new BatchSession(Implementation.CreateBatch(((BatchInfo) info).Implementation, SessionType), SessionType.IsAttended);
      }
      else
      {
        session = new BatchSession(null, SessionType.IsAttended);
      }
      return session;
    }

    public IBatchSession OpenBatch(IBatchInfo info)
    {
      IBatchSession session = null;

      if (_sessionInfo.ReportingEnabled && Implementation != null)
      {
        session = new BatchSession(Implementation.OpenBatch(((BatchInfo) info).Implementation, SessionType), SessionType.IsAttended);
      }
      else
      {
        session = new BatchSession(null, SessionType.IsAttended);
      }
      return session;
    }
  }
}
