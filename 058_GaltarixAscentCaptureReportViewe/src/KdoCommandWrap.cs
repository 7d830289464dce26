/*
 * Forwards each IKdoCommand member to a wrapped command. On Dispose it releases that command's COM
 * reference and clears the field, so the wrapper's members cannot be used afterwards.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for KdoCommandWrap.
	/// </summary>
	public class KdoCommandWrap : IKdoCommand, IDisposable
	{
		private IKdoCommand m_oCommand;

		public KdoCommandWrap(IKdoCommand oCommand)
		{
			m_oCommand = oCommand;
		}

		public void Dispose()
		{
			if (null != m_oCommand)
			{
				// The wrapped object may be a managed implementation, which has no COM reference
				// to release.
				if (Marshal.IsComObject(m_oCommand))
				{
					Marshal.ReleaseComObject(m_oCommand);
				}
				m_oCommand = null;
			}
		}

		public KdoParameter AddParameter(string bstrName, object varValue, int lLength)
		{
			// This overload passes ParameterType.Unknown for the parameter type.
			return m_oCommand.AddParameter(bstrName, varValue, lLength, ParameterType.Unknown);
		}

		public KdoParameter AddParameter(string bstrName, object varValue, int lLength, ParameterType eType)
		{
			return m_oCommand.AddParameter(bstrName, varValue, lLength, eType);
		}

		public int Execute(bool bWantReturn)
		{
			return m_oCommand.Execute(bWantReturn);
		}

		public int ExecuteAsReader(bool bWantReturn)
		{
			return m_oCommand.ExecuteAsReader(bWantReturn);
		}

		public KdoRecordset OpenRecordset()
		{
			return m_oCommand.OpenRecordset();
		}
    
		public object get_ParameterValue(int lParameter)
		{
			return m_oCommand.get_ParameterValue(lParameter);
		}

		public KdoDatabase Database
		{
			set { m_oCommand.Database = value; }
			get { return m_oCommand.Database; }
		}

		public string Command
		{
			set { m_oCommand.Command = value; }
			get { return m_oCommand.Command; }
		}
		
		public CommandType CommandType
		{
			set { m_oCommand.CommandType = value; }
			get { return m_oCommand.CommandType; }
		}    

		public string StoredProcedure
		{
			set { m_oCommand.StoredProcedure = value; }
		}    

		public int ParameterCount
		{
			get { return m_oCommand.ParameterCount; }
		}    
	}
}
