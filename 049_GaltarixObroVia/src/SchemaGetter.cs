using System;
using System.Data;
using System.Windows.Forms;

using Galtarix.RENLETEC.Log;
using Galtarix.IObroVia;

using System.Collections.Specialized;

namespace Galtarix.ObroVia
{
	public class SchemaGetter : ISchemaGetter
	{
		private IDorvolinConnection	m_oConnection = null;

		public SchemaGetter(IDorvolinConnection oConnection)
		{
			this.m_oConnection	= oConnection;
		}

		/// <summary>
		/// Get all the schema data details, return by a string array.
		/// </summary>
		public string[] GetSchema()
		{
			string[] aryStr = null;

			// A connection that is already open belongs to the caller, so it is left open; only a
			// connection opened here is closed.
			bool		bOpened = Connection.IsOpen();

			if (bOpened)
			{	// Connection already opened by others
				aryStr = DumpSchema();
			}
			else
			{	// No connection opened yet
				try
				{
					// Close runs in the finally block, so a connection opened here is closed even
					// if the dump throws.
					Connection.Open();
					aryStr = DumpSchema();
				}
				finally
				{
					Connection.Close();
				}
			}

			return aryStr;
		}
		
		/// <summary>
		/// The SQL statement for getting the foregin keys information.
		/// </summary>
		virtual protected string SqlSelectFKs
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// The SQL statement for getting the table inromation.
		/// </summary>
		virtual protected string SqlSelectTables
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// The SQL statement for getting the column information.
		/// </summary>
		virtual protected string SqlSelectColumns
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// The SQL statement for getting the primary key information.
		/// </summary>
		virtual protected string SqlSelectPrimaryKeys
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// The SQL statement for getting the index information.
		/// </summary>
		virtual protected string SqlSelectIndices
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// The SQL statement for getting the stored procedure information.
		/// </summary>
		virtual protected string SqlSelectStoredProcedures
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// The SQL statement for getting the store procedure parameter information.
		/// </summary>
		virtual protected string SqlSelectParemeters
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// The SQL statement for getting the trigger information.
		/// </summary>
		virtual protected string SqlSelectTriggers
		{
			get
			{
				return "";
			}
		}

		/// <summary>
		/// The dbms provider original implement the dump schema function, it will be invoked by GetSchema function.
		/// </summary>
		protected string[] DumpSchema()
		{
			// The output starts with a timestamp line and a blank line, then one block per section
			// whose query is not empty.
			string[] st = null;
			StringCollection sc = new StringCollection();

			sc.Add(DateTime.Now.ToString());
			sc.Add("");

			try
			{
				// Sections are written in this fixed order, so output for the same schema can be
				// compared line by line.
				DumpSchema("Tables", this.SqlSelectTables, ref sc);
				DumpSchema("Columns", this.SqlSelectColumns, ref sc);
				DumpSchema("PrimaryKeys", this.SqlSelectPrimaryKeys, ref sc);
				DumpSchema("ForeignKeys", this.SqlSelectFKs, ref sc);
				DumpSchema("Indexes", this.SqlSelectIndices, ref sc);
				DumpSchema("Stored Procedures", this.SqlSelectStoredProcedures, ref sc);
				DumpSchema("ProcedureParameters", this.SqlSelectParemeters, ref sc);
				DumpSchema("Triggers", this.SqlSelectTriggers, ref sc);

				st = new string[sc.Count];
				sc.CopyTo(st, 0);
			}
			catch (Exception ex)
			{
				// Any failure is reported as a single ObroVia error, and no partial dump is
				// returned.
				ObroViaException.Raise(ObroViaErrorEnum.obroViaDO_Error, ex);
			}

			return st;
		}

		/// <summary>
		/// The actual implement of the dump schema function.
		/// </summary>
		private void DumpSchema(string strTitle, string strSQL, ref StringCollection sc)
		{
			// Skipping an empty query here also leaves out the section heading.
			if (strSQL.Length > 0)
			{
				sc.Add("*** " + strTitle + " ***");
				sc.Add("");

				IDorvolinDataReader rs = Connection.GetDataReader(strSQL);

				while (!rs.IsEOF())
				{
					int iCount = rs.GetFieldCount();
					for (int i = 0; i < iCount; i++)
					{
						// Writes each row as "name: value" lines with a blank line after it. For
						// example, a table row with two columns gives three lines.
						sc.Add(rs.GetFieldName(i) + ": " + rs.GetFieldValue(i));
					}

					sc.Add("");
					rs.MoveNextRow();
				}

				// This is not reached if a read throws, because there is no finally block.
				rs.CloseReader();
			}
		}

		/// <summary>
		/// Return the connection object.
		/// </summary>
		private IDorvolinConnection Connection
		{
			get
			{
				return m_oConnection;
			}
		}
	}
}
