using System;
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom;

namespace Galtarix.Capture.ReportingCom
{
	/// <summary>
	/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
	/// determines whether to call the interface or not
	/// </summary>
	[ComVisible(true),
	Guid("9DCAF69C-85AD-465B-A88B-D7088B8D5813"),
	ClassInterface(ClassInterfaceType.None),
	ProgId("Galtarix.Capture.ReportingCom.DocumentCollection")]
	public class DocumentCollection : Interfaces.IDocumentCollection 
	{
		/// <summary>
		/// Null whenever reporting was disabled at construction time.
		/// </summary>
		internal Reporting.Interfaces.IDocumentCollection Implementation;
		/// <summary>
		/// Read once in the constructor. A later change to the configuration does not affect an
		/// existing instance.
		/// </summary>
		private bool m_bReportingEnabled;

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public DocumentCollection()
		{
			if ( Settings.ReportingEnabled() )
			{
				m_bReportingEnabled = true;
				// The whole assembly-qualified name goes through Replace, so every occurrence of
				// "Capture.ReportingCom" changes, including any in the assembly part. For example,
				// Galtarix.Capture.ReportingCom.DocumentCollection becomes
				// Galtarix.Capture.Reporting.DocumentCollection. The reporting type must therefore
				// keep the same class name under the matching namespace.
				Type objectType = Type.GetType(this.GetType().AssemblyQualifiedName.Replace("Capture.ReportingCom", "Capture.Reporting"));
				Implementation = (Reporting.Interfaces.IDocumentCollection)Activator.CreateInstance(objectType);
			}
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public Interfaces.IDocument AddDocument(string id)
		{
			Reporting.Interfaces.IDocument experimentalImplementation = null;
			// When reporting is off, Implementation stays null and must not be touched.
			if ( m_bReportingEnabled ) 
			{
				experimentalImplementation = Implementation.AddDocument(id);
			}
			// A wrapper is returned even when reporting is off, so COM callers never get null. Its
			// members then fall back to their defaults.
			return new ReportingCom.Document(experimentalImplementation);
		}
	}
}
