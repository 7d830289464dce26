/*
 * Wraps the System.Data.OleDb connection, command, parameter, parameter collection and data reader
 * types behind the IJetDbMgr and IOleDb* interfaces, each class keeping the wrapped object in
 * m_Self and forwarding calls to it. CCSharpJetDbServer is the entry point: it creates a
 * connection, a command bound to a connection, and parameters. Commands hand out readers and
 * parameter collections as new wrappers. Enum values cross the interfaces as Int32 and are cast
 * back to OleDbType, ParameterDirection and CommandType. Incoming interface objects are cast back
 * to the concrete wrapper classes here, so other implementations raise InvalidCastException.
 */
using System;
using System.Data.OleDb;
using System.Runtime.InteropServices;

using System.Data;
using Autodesk.AutoCAD.OleDb32;

namespace Autodesk.AutoCAD.JetDb32
{
	[Guid("E8F790FF-F496-4cb4-8ACC-5576434DE1CA")]
	public class CCSharpJetDbServer : IJetDbMgr
	{
		public IOleDbConnection CreateOleDbConnection(String initString)
		{
			return new COleDbConnection(initString);	
		}

		public IOleDbCommand CreateOleDbCommand(String commandString, IOleDbConnection pOleDbConn)
		{
			return new COleDbCommand(commandString, pOleDbConn);
		}

		public IOleDbParameter CreateOleDbParameter(String paramString, Int32 lOleDbType)
		{
			// The integer is cast straight to OleDbType, so callers pass that enum's numeric
			// value.
			return new COleDbParameter(paramString, (OleDbType) lOleDbType);
		}
	}

	[Guid("0CDBE017-D6CD-49d6-B2C5-3C7D9BBC1FE8")]
	public class COleDbDataReader : IOleDbDataReader
	{
		OleDbDataReader m_Self;

		internal COleDbDataReader(OleDbDataReader Self)
		{
			m_Self = Self;
		}

		public bool Read()
		{
			return m_Self.Read();
		}
		
		public Object GetObject(String name)
		{
			// Reads the named column of the current row, so Read must have returned true first.
			return m_Self[name];
		}	

		public void Close()
		{
			m_Self.Close();
		}
	}

	[Guid("8352031A-CEF7-408f-BF54-95481AB7FE44")]
	public class COleDbParameter : IOleDbParameter
	{
		OleDbParameter m_Self;
		
		internal OleDbParameter GetOleDbParameter()
		{
			return m_Self;
		}
		
		internal COleDbParameter(OleDbParameter Self)
		{
			m_Self = Self;
		}

		internal COleDbParameter(string paramString, OleDbType oleDbType)
		{
			// An empty name yields a default OleDbParameter and oleDbType is ignored.
			if (paramString.Length != 0)
				m_Self = new OleDbParameter(paramString, oleDbType);
			else
				m_Self = new OleDbParameter();
		}

		public Object Value
		{
			get { return m_Self.Value; }
			set { m_Self.Value = value; }
		}

		public Int32 Direction
		{
			get { return (Int32) m_Self.Direction; }
			set { m_Self.Direction = (ParameterDirection) value; }
		}
	}

	[Guid("F60D8756-347D-4e36-BBA5-E209B48329ED")]
	public class COleDbParameterCollection : IOleDbParameterCollection
	{
		OleDbParameterCollection m_Self;

		internal COleDbParameterCollection(OleDbParameterCollection Self)
		{
			m_Self = Self;
		}

		public IOleDbParameter Add(String parameterName, Int32 oleDbType)
		{			
			// The wrapper holds the parameter object that now sits in the collection, so setting
			// Value or Direction on it changes the command's parameter.
			return new COleDbParameter(m_Self.Add(parameterName, (OleDbType) oleDbType));
		}

		public IOleDbParameter AddParam(IOleDbParameter oleDbParameter)
		{
			return new COleDbParameter(m_Self.Add(((COleDbParameter) oleDbParameter).GetOleDbParameter()));			
		}
	}

	[Guid("B3FF07BA-F628-4ea1-853B-ECFDF2CEB047")]
	public class COleDbCommand : IOleDbCommand
	{
		OleDbCommand m_Self;

		public COleDbCommand(String commandString, IOleDbConnection pOleDbConn)
		{
			// An empty command string gives an empty command even when a connection is passed, and
			// the connection is then not attached.
			if (commandString.Length != 0)
				if (pOleDbConn != null)
					m_Self = new OleDbCommand(commandString, ((COleDbConnection) pOleDbConn).GetOleDbConnection());	
				else
					m_Self = new OleDbCommand(commandString);			
			else
				m_Self = new OleDbCommand();
		}

		internal COleDbCommand(OleDbCommand Self)
		{
			m_Self = Self;
		}

		public String CommandText
		{
			get { return m_Self.CommandText; }
			set { m_Self.CommandText = value; }
		}

		public Int32 CommandType
		{
			get { return (Int32) m_Self.CommandType; }
			set { m_Self.CommandType = (CommandType)value; }
		}

		public Int32 ExecuteNonQuery()
		{
			return m_Self.ExecuteNonQuery();
		}

		public void Dispose()
		{
			m_Self.Dispose();
		}

		public IOleDbParameterCollection Parameters
		{
			// Each read builds a new wrapper over the command's same parameter collection.
			get { return new COleDbParameterCollection(m_Self.Parameters); }
		}

		public IOleDbDataReader ExecuteReader()
		{
			return new COleDbDataReader(m_Self.ExecuteReader());
		}
	}

	[Guid("A8606BC7-493B-4b93-A400-8D665550AF07")]
	public class COleDbConnection : IOleDbConnection
	{
		OleDbConnection m_Self;

		internal OleDbConnection GetOleDbConnection()
		{
			return m_Self;
		}
		
		internal COleDbConnection(String connectionString)
		{
			// An empty string gives a connection with no connection string, which must be set
			// before Open.
			if (connectionString.Length == 0)
				m_Self = new OleDbConnection();
			else 
				m_Self = new OleDbConnection(connectionString);					
		}

		public void Open()
		{
			m_Self.Open();
		}

		public void Close()
		{
			m_Self.Close();
		}

		public void Dispose()
		{
			m_Self.Dispose();
		}

		public Object GetOleDbSchemaTable(Guid schema, Object[] restrictions)
		{
			return m_Self.GetOleDbSchemaTable(schema, restrictions);
		}

		public IOleDbCommand CreateCommand()
		{
			return new COleDbCommand(m_Self.CreateCommand());
		}

		public Int32 State
		{
			// Returns the ConnectionState flags as their integer value.
			get { return (Int32) m_Self.State; }
		}
	}
}
