using System;
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;


namespace Galtarix.Capture.ReportingCom
{
	/// <summary>
	/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
	/// determines whether to call the interface or not
	/// </summary>
	[ComVisible(true),
	Guid("E66741E2-38A6-4E1E-8627-4EDB4995AB62"),
	ClassInterface(ClassInterfaceType.None),
	ProgId("Galtarix.Capture.ReportingCom.RuntimeSession")]
	public class RuntimeSession : IRuntimeSession
	{
		/// <summary>
		/// Null when reporting was off at construction. It is also set to null again after
		/// CloseSession has forwarded the close.
		/// </summary>
		private Reporting.Interfaces.IRuntimeSession Implementation;
		/// <summary>
		/// Kept from OpenSession. CreateBatch and OpenBatch read it, so OpenSession must be called
		/// before them.
		/// </summary>
		private ISessionInfo _sessionInfo;

		public RuntimeSession()
		{
			if ( Settings.ReportingEnabled() )
			{
				Type objectType = Type.GetType(this.GetType().AssemblyQualifiedName.Replace("Capture.ReportingCom", "Capture.Reporting"));
				Implementation = (Reporting.Interfaces.IRuntimeSession)Activator.CreateInstance(objectType);
			}
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		/// <param name="info"></param>
		public void OpenSession(ISessionInfo info)
		{
			_sessionInfo = info;
			// Both checks are required. The session info can turn reporting off for this session
			// even when the global setting created an implementation.
			if ( _sessionInfo.ReportingEnabled && Implementation != null )
			{
				// The cast requires info to be this assembly's SessionInfo, since only that class
				// exposes the wrapped implementation.
				Implementation.OpenSession(((SessionInfo)_sessionInfo).Implementation);
			}
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public void CloseSession()
		{
			// Closing before any OpenSession call does nothing.
			if ( _sessionInfo == null ) return;

			if ( _sessionInfo.ReportingEnabled && Implementation != null )
			{
				Implementation.CloseSession();
				// Dropping the implementation means a second CloseSession is not forwarded, and
				// later batch calls return inactive sessions.
				Implementation = null;
			}
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		/// <param name="info"></param>
		/// <returns></returns>
		public IBatchSession CreateBatch(IBatchInfo info)
		{
			IBatchSession bsess = null;

			if ( _sessionInfo.ReportingEnabled && Implementation != null ) 
			{
                // The cast requires info to be this assembly's BatchInfo.
                var poSession = Implementation.CreateBatch(((BatchInfo)info).Implementation);
				// The interactive flag comes from the session info, so every batch inherits how
				// the module is running.
				bsess = new BatchSession(poSession, _sessionInfo.IsInteractive);
			}
			else
			{
				// An inactive BatchSession is still returned, so callers can use the result
				// without checking whether reporting is on.
				bsess = new BatchSession(null, _sessionInfo.IsInteractive);
			}

			return bsess;
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		/// <param name="info"></param>
		/// <returns></returns>
		public IBatchSession OpenBatch(IBatchInfo info)
		{
			IBatchSession bsess = null;

			if ( _sessionInfo.ReportingEnabled && Implementation != null ) 
			{
                // As in CreateBatch, info must be this assembly's BatchInfo, and the flag is
                // copied from the session.
                var poSession = Implementation.OpenBatch(((BatchInfo)info).Implementation);
				bsess = new BatchSession(poSession, _sessionInfo.IsInteractive);
			}
			else
			{
				bsess = new BatchSession(null, _sessionInfo.IsInteractive);
			}

			return bsess;
		}
	}
}
