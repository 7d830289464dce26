using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom
{
	/// <summary>
	/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
	/// determines whether to call the interface or not
	/// </summary>
	[ComVisible(true),
	Guid("519362AC-153F-45EA-90C2-66769B8AEBB3"),
	ClassInterface(ClassInterfaceType.None),
	ProgId("Galtarix.Capture.ReportingCom.PageCollection")]
	public class PageCollection : Interfaces.IPageCollection
	{
		/// <summary>
		/// Stays null when reporting was disabled at construction. Every member checks
		/// m_bReportingEnabled before using it.
		/// </summary>
		internal Reporting.Interfaces.IPageCollection Implementation;
		private bool m_bReportingEnabled;

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public PageCollection()
		{
			// The setting is read here once per collection. Instances created before a
			// configuration change keep their old behaviour.
			if ( Settings.ReportingEnabled() )
			{
				m_bReportingEnabled = true;
				// The type name is mapped from this namespace to the Reporting one, so the
				// reporting assembly must define a class with the same name.
				Type objectType = Type.GetType(this.GetType().AssemblyQualifiedName.Replace("Capture.ReportingCom", "Capture.Reporting"));
				Implementation = (Reporting.Interfaces.IPageCollection)Activator.CreateInstance(objectType);
			}
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		internal List<string> PageIds
		{
			// Internal and not on the COM interface. It lets other wrappers pass page ids to the
			// reporting layer.
			get
			{
				// If reporting is disabled just return an empty list.
				if ( !m_bReportingEnabled ) return new List<string>();

				// Go continue on an execute the wrapped method.
				return Implementation.PageIds;
			}
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public Interfaces.IPage AddPage(string id)
		{
			// A Page wrapper with a null implementation is returned when reporting is off, so
			// callers never receive null.
			Reporting.Interfaces.IPage experimentalImplementation = null;
			if ( m_bReportingEnabled ) 
			{
				experimentalImplementation = Implementation.AddPage(id);
			}
			return new ReportingCom.Page(experimentalImplementation);
		}
	}
}
