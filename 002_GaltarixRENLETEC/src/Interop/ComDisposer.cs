using System;
using System.Runtime.InteropServices;

namespace Galtarix.RENLETEC.Interop
{
	/// <summary>
	/// Releases a COM object at the end of a using block; a null or a plain .NET object is left
	/// alone. A second Dispose does nothing.
	/// </summary>
	public class ComDisposer : IDisposable
	{
		private object m_oComObject;

		public ComDisposer(object oComObject)
		{
			m_oComObject = oComObject;
		}

		public void Dispose()
		{
			if (m_oComObject != null && Marshal.IsComObject(m_oComObject))
				Marshal.ReleaseComObject(m_oComObject);
			m_oComObject = null;
		}
	}
}
