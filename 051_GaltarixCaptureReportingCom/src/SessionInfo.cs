using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom
{
    /// <summary>
    /// This is a wrapper for Reporting Layer .NET component.  It contains logic that
    /// determines whether to call the interface or not. This class is used to communicate
    /// with IRuntimeSessions.
    /// </summary>
	[ComVisible(true),
	Guid("32661FB9-6918-4079-9ECE-318ECBD3A1B8"),
	ClassInterface(ClassInterfaceType.None),
    	ProgId("Galtarix.Capture.ReportingCom.SessionInfo")]
    public class SessionInfo : ReportingCom.Interfaces.ISessionInfo
    {
		/// <summary>
		/// Unlike the other wrappers, this is always created in the constructor, whatever the
		/// reporting setting.
		/// </summary>
		internal Reporting.Interfaces.ISessionInfo Implementation;
		private bool m_bReportingEnabled;
        private bool m_bIsInteractive;

        /// <summary>
        /// This is a wrapper for Reporting Layer .NET component.  It contains logic that
        /// determines whether to call the interface or not. This class is used to communicate
        /// with IRuntimeSessions.
        /// </summary>
        /// 
		public bool ReportingEnabled 
		{
			// ReportingEnabled can only be true while an implementation exists. Without one, reads
			// give false and writes are ignored.
			get { return Implementation == null ? false : m_bReportingEnabled; }
			// A COM client may clear this flag to switch reporting off for one session.
			// RuntimeSession checks it before every forwarded call.
			set { if (Implementation != null) m_bReportingEnabled = value; }
		}

        /// <summary>
        /// This is a wrapper for Reporting Layer .NET component.  It contains logic that
        /// determines whether to call the interface or not. This class is used to communicate
        /// with IRuntimeSessions.
        /// </summary>
        /// 
        public bool IsInteractive
        {
            // Plain local state, never forwarded to the reporting component.
            get { return m_bIsInteractive; }
            set { m_bIsInteractive = value; }
        }

        /// <summary>
        /// This is a wrapper for Reporting Layer .NET component.  It contains logic that
        /// determines whether to call the interface or not. This class is used to communicate
        /// with IRuntimeSessions.
        /// </summary>
        public SessionInfo()
        {
			// Creation is unconditional, so the Reporting assembly must be loadable even when
			// reporting is disabled.
			Type objectType = Type.GetType(this.GetType().AssemblyQualifiedName.Replace("Capture.ReportingCom", "Capture.Reporting"));
			Implementation = (Reporting.Interfaces.ISessionInfo)Activator.CreateInstance(objectType);

            // Captured from the process before ReportingEnabled is set. Its value is true for
            // desktop processes and false for services.
            IsInteractive = Environment.UserInteractive;
			// This runs after Implementation is assigned, because the setter ignores the value
			// while Implementation is null.
			ReportingEnabled = Settings.ReportingEnabled();
        }

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public int SiteId
		{
			// Numeric properties read -1 when no implementation exists.
			get { return Implementation == null ? -1 : Implementation.SiteId; }
			set { if (Implementation != null) Implementation.SiteId = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string SiteName
		{
			// String properties fall back to an empty string rather than null when unwrapped,
			// unlike IndexField and Page.
			get { return Implementation == null ? "" : Implementation.SiteName; }
			set { if (Implementation != null) Implementation.SiteName = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string Station
		{
			get { return Implementation == null ? "" : Implementation.Station; }
			set { if (Implementation != null) Implementation.Station = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string ModuleId
		{
			get { return Implementation == null ? "" : Implementation.ModuleId; }
			set { if (Implementation != null) Implementation.ModuleId = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string ModuleName
		{
			get { return Implementation == null ? "" : Implementation.ModuleName; }
			set { if (Implementation != null) Implementation.ModuleName = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string UserId
		{
			get { return Implementation == null ? "" : Implementation.UserId; }
			set { if (Implementation != null) Implementation.UserId = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string UserName
		{
			get { return Implementation == null ? "" : Implementation.UserName; }
			set { if (Implementation != null) Implementation.UserName = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public bool AuditEnabled
		{
			// AuditEnabled comes from the wrapped object, not from the global reporting setting.
			get { return Implementation == null ? false : Implementation.AuditEnabled; }
			set { if (Implementation != null) Implementation.AuditEnabled = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string WindowsUserID
		{
			// This and the following machine and account properties behave the same way: they read
			// an empty string when unwrapped, and writes are ignored.
			get { return Implementation == null ? string.Empty : Implementation.WindowsUserID; }
			set { if (Implementation != null) Implementation.WindowsUserID = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string WindowsUserName
		{
			get { return Implementation == null ? string.Empty : Implementation.WindowsUserName; }
			set { if (Implementation != null) Implementation.WindowsUserName = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string MachineName
		{
			get { return Implementation == null ? string.Empty : Implementation.MachineName; }
			set { if (Implementation != null) Implementation.MachineName = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not. This class is used to communicate
		/// with IRuntimeSessions.
		/// </summary>
		public string MachineAddress
		{
			get { return Implementation == null ? string.Empty : Implementation.MachineAddress; }
			set { if (Implementation != null) Implementation.MachineAddress = value; }
		}
	}
}
