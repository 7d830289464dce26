using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom
{
	/// <summary>
	/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
	/// determines whether to call the interface or not
	/// </summary>
    [ComVisible(true),
	Guid("5F3E70FB-C035-4588-8630-4C12D2A65B00"),
    ClassInterface(ClassInterfaceType.None),
    ProgId("Galtarix.Capture.ReportingCom.IndexField")]
	public class IndexField : ReportingCom.Interfaces.IIndexField
	{
		/// <summary>
		/// May be null. Every member checks it, so a field built while reporting is off accepts
		/// writes and ignores them.
		/// </summary>
		internal Reporting.Interfaces.IIndexField Implementation;

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		/// <param name="field"></param>
		public IndexField(Reporting.Interfaces.IIndexField field)
		{
			// The caller decides whether reporting is active by passing a real field or null.
			Implementation = field;
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public string Name
		{
			// When nothing is wrapped, reads return null and writes are dropped.
			get { return Implementation == null ? null : Implementation.Name; }
			set { if (Implementation != null) Implementation.Name = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public string Value
		{
			get { return Implementation == null ? null : Implementation.Value; }
			set { if (Implementation != null) Implementation.Value = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public int RowId
		{
			// -1 marks "no value" for the numeric properties when nothing is wrapped, so callers
			// can tell it apart from a real 0.
			get { return Implementation == null ? -1 : Implementation.RowId; }
			set { if (Implementation != null) Implementation.RowId = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public int KeyStrokes
		{
			get { return Implementation == null ? -1 : Implementation.KeyStrokes; }
			set { if (Implementation != null) Implementation.KeyStrokes = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public bool IsValid
		{
			// Without an implementation the field reports itself as not valid.
			get { return Implementation == null ? false : Implementation.IsValid; }
			set { if (Implementation != null) Implementation.IsValid = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public int Confidence
		{
			// Like RowId, this reads -1 when no reporting field backs this wrapper.
			get { return Implementation == null ? -1 : Implementation.Confidence; }
			set { if (Implementation != null) Implementation.Confidence = value; }
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public int ConfidentCharacters
		{
			get { return Implementation == null ? -1 : Implementation.ConfidentCharacters; }
			set { if (Implementation != null) Implementation.ConfidentCharacters = value; }
		}
    }
}
