/*
 * Runs one command on a KdoDatabase, either as SQL text through the database or as a stored
 * procedure through its connection. Parameters collect in order through AddParameter; each
 * procedure call builds a fresh DorvolinParameterList from them, and Execute copies the values the
 * procedure left back into the same positions, which get_ParameterValue then reads by index.
 * Errors of the connection reach callers as COMException through KdoErrors.Wrap.
 */
using System;
using System.Collections.Generic;
using Galtarix.IObroVia;
using Galtarix.ObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>SQL text or a stored procedure on a KdoDatabase; a procedure's parameters come back with what it set.</summary>
	public class KdoCommand : IKdoCommand, IDisposable
	{
		private readonly List<KdoParameter> m_oParameters = new List<KdoParameter>();

		public KdoDatabase Database { get; set; }
		public string Command { get; set; }
		public CommandType CommandType { get; set; }

		public string StoredProcedure
		{
			set
			{
				Command = value;
				CommandType = CommandType.KDO_CMD_STOREDPROCEDURE;
			}
		}

		public int ParameterCount
		{
			get { return m_oParameters.Count; }
		}

		public KdoParameter AddParameter(string bstrName, object varValue, int lLength, ParameterType eType)
		{
			KdoParameter oParameter = new KdoParameter { Name = bstrName, Value = varValue, Length = lLength, Type = eType };
			m_oParameters.Add(oParameter);
			return oParameter;
		}

		public object get_ParameterValue(int lParameter)
		{
			return m_oParameters[lParameter].Value;
		}

		/// <summary>Auto runs a single word as a stored procedure and anything else as SQL text.</summary>
		private bool IsStoredProcedure
		{
			get
			{
				// Example: Auto with " usp_Load " trims to one word and runs as a procedure;
				// "SELECT 1" holds a space and runs as text.
				return CommandType == CommandType.KDO_CMD_STOREDPROCEDURE
					|| (CommandType == CommandType.Auto && Command.Trim().IndexOfAny(new[] { ' ', '\t', '\n', '\r' }) < 0);
			}
		}

		public int Execute(bool bWantReturn)
		{
			if (!IsStoredProcedure)
			{
				// SQL text ignores the parameters added.
				return Database.Execute(Command, bWantReturn);
			}
			DorvolinParameterList oList = Parameters();
			int nResult = KdoErrors.Wrap(() => Database.Connection.ExecuteStoredProc(Command, oList, bWantReturn, false));
			// Copies back by position, so the list must not change between building oList and
			// here; DBNull from the procedure becomes null.
			for (int i = 0; i < m_oParameters.Count; i++)
			{
				m_oParameters[i].Value = oList[i].Value is DBNull ? null : oList[i].Value;
			}
			return nResult;
		}

		public int ExecuteAsReader(bool bWantReturn)
		{
			return Execute(bWantReturn);
		}

		public KdoRecordset OpenRecordset()
		{
			if (!IsStoredProcedure)
			{
				return Database.OpenRecordset(Command);
			}
			// Values the procedure sets are not read back here, only the rows.
			return KdoErrors.Wrap(() => KdoRecordset.Read(Database.Connection.GetDataReaderFromStoredPro(Command, Parameters(), false)));
		}

		/// <summary>Every parameter goes both ways, so that what the procedure returns in it is read back.</summary>
		private DorvolinParameterList Parameters()
		{
			DorvolinParameterList oList = new DorvolinParameterList();
			foreach (KdoParameter oParameter in m_oParameters)
			{
				oList.Add(new DorvolinParameter(oParameter.Name, oParameter.Value ?? DBNull.Value, DataType(oParameter.Value, oParameter.Type),
					DorvolinParameterDirection.DorvolinParamInputOutput, oParameter.Length));
			}
			return oList;
		}

		internal static ObroViaDataTypeEnum DataType(object oValue, ParameterType eType)
		{
			// The checks run in order: an explicit LONG or DATE type wins over the value, e.g. "5"
			// with KDOPRM_TYPE_LONG is sent as Int32; a null of Unknown type falls through to
			// Char.
			if (eType == ParameterType.KDOPRM_TYPE_LONG || oValue is int || oValue is short || oValue is long || oValue is byte)
			{
				return ObroViaDataTypeEnum.dorvolinInt32;
			}
			if (eType == ParameterType.KDOPRM_TYPE_DATE || oValue is DateTime)
			{
				return ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP;
			}
			if (oValue is double || oValue is float || oValue is decimal)
			{
				return ObroViaDataTypeEnum.DorvolinTypeDouble;
			}
			if (oValue is bool)
			{
				return ObroViaDataTypeEnum.DorvolinTypeBoolean;
			}
			return ObroViaDataTypeEnum.DorvolinTypeChar;
		}

		public void Dispose()
		{
			// Only forgets the parameters; the database stays open.
			m_oParameters.Clear();
		}
	}
}
