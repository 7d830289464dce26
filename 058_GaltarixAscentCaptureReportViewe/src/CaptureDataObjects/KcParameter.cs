using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.CaptureDataObjects
{
	/// <summary>Releases a command parameter of the database classes when its using block ends.</summary>
	public sealed class KcParameter : IDisposable
	{
		private KdoParameter m_oParameter;

		public KcParameter(ref KdoParameter oParameter)
		{
			m_oParameter = oParameter;
		}

		public void Dispose()
		{
			if (m_oParameter != null && Marshal.IsComObject(m_oParameter))
			{
				Marshal.ReleaseComObject(m_oParameter);
			}
			m_oParameter = null;
		}
	}
}
