using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom
{
	/// <summary>
	/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
	/// determines whether to call the interface or not
	/// </summary>
	[ComVisible(true),
	Guid("4DA0B83F-D3E9-43E3-8B1B-1731894B23DC"),
	ClassInterface(ClassInterfaceType.None),
	ProgId("Galtarix.Capture.ReportingCom.Page")]
	public class Page : Interfaces.IPage
	{
		/// <summary>
		/// Null when the owning collection or document had reporting switched off.
		/// </summary>
		internal Reporting.Interfaces.IPage Implementation;

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		/// <param name="item"></param>
		internal Page(Reporting.Interfaces.IPage item)
		{
			// Internal, so COM clients only get pages through AddPage on a collection or document.
			Implementation = item;
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		public string Id
		{
			// With no implementation, Id reads as null and assignments are lost.
			get { return Implementation == null ? null : Implementation.Id; }
			set { if (Implementation != null) Implementation.Id = value; }
		}
	}
}
