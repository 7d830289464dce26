using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.CaptureDataObjects
{
	/// <summary>Closes and releases a recordset of the database classes when its using block ends.</summary>
	public sealed class KcRecordset : IDisposable
	{
		private KdoRecordset m_oRecordset;

		public KcRecordset(ref KdoRecordset oRecordset)
		{
			m_oRecordset = oRecordset;
		}

		public void Dispose()
		{
			if (m_oRecordset != null)
			{
				m_oRecordset.Close();
				if (Marshal.IsComObject(m_oRecordset))
				{
					Marshal.ReleaseComObject(m_oRecordset);
				}
				m_oRecordset = null;
			}
		}
	}
}
