using System;
using System.Runtime.Serialization;

namespace Galtarix.RENLETEC.Error
{
	/// <summary>
	/// Exception of the product's modules: a module ID, an error number and a message that is a
	/// composite format applied to its arguments when read. Its serialized fields are the ones that
	/// part 055 maps its SAException onto.
	/// </summary>
	[Serializable]
	public class DorvolinException : Exception, ISerializable
	{
		protected internal string m_strModuleID = "";
		protected internal int m_nError;
		protected internal int m_nLineNumber;
		protected internal object[] m_oaMessageArguments;

		public DorvolinException(string strModuleID, object oSource, int nError, string strMessage, object[] oArgArray)
			: this(strModuleID, oSource, nError, strMessage, oArgArray, null)
		{
		}

		public DorvolinException(string strModuleID, object oSource, int nError, string strMessage, object[] oArgArray, Exception oExc)
			: base(strMessage, oExc)
		{
			if (oSource != null)
			{
				Source = oSource.GetType().FullName;
			}
			m_strModuleID = strModuleID ?? "";
			m_nError = nError;
			m_oaMessageArguments = oArgArray;
		}

		/// <summary>
		/// Wraps another exception: a COMException keeps its HRESULT as the error number, a
		/// DorvolinException its own error and arguments; any other gets its HResult.
		/// </summary>
		public DorvolinException(string strModuleID, Exception oExc)
			: base(oExc is DorvolinException ? ((DorvolinException)oExc).MessageUnformatted : oExc.Message, oExc)
		{
			m_strModuleID = strModuleID ?? "";
			DorvolinException oDorvolinExc = oExc as DorvolinException;
			if (oDorvolinExc != null)
			{
				m_nError = oDorvolinExc.Error;
				m_oaMessageArguments = oDorvolinExc.MessageArguments;
			}
			else
			{
				m_nError = oExc is System.Runtime.InteropServices.COMException ? ((System.Runtime.InteropServices.COMException)oExc).ErrorCode : oExc.HResult;
			}
		}

		protected DorvolinException(SerializationInfo oInfo, StreamingContext oContext) : base(oInfo, oContext)
		{
			m_strModuleID = oInfo.GetString("m_strModuleID");
			m_nError = oInfo.GetInt32("m_nError");
			m_nLineNumber = oInfo.GetInt32("m_nLineNumber");
			m_oaMessageArguments = (object[])oInfo.GetValue("m_oaMessageArguments", typeof(object[]));
		}

		public override void GetObjectData(SerializationInfo oInfo, StreamingContext oContext)
		{
			base.GetObjectData(oInfo, oContext);
			oInfo.AddValue("m_strModuleID", m_strModuleID);
			oInfo.AddValue("m_nError", m_nError);
			oInfo.AddValue("m_nLineNumber", m_nLineNumber);
			oInfo.AddValue("m_oaMessageArguments", m_oaMessageArguments, typeof(object[]));
		}

		public int Error { get { return m_nError; } }

		public string MessageUnformatted { get { return base.Message; } }

		public object[] MessageArguments { get { return m_oaMessageArguments; } }

		/// <summary>
		/// "Module: text", with the arguments put into the text's format items.
		/// </summary>
		public override string Message
		{
			get
			{
				string strMessage = (m_strModuleID.Length > 0 ? m_strModuleID + ": " : "") + base.Message;
				return m_oaMessageArguments == null ? strMessage : string.Format(strMessage, m_oaMessageArguments);
			}
		}
	}
}
