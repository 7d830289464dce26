// Stands in for the command part that the Oracle (ODP.NET) and DB2 .NET clients share: the statement text
// and its named parameters are handed on to SQLite, procedures to ClientProcedure; SQLite errors become the
// client's own errors.
using System;
using System.Data;
using System.Linq;
using Mono.Data.Sqlite;

namespace SqliteClient
{
    public abstract class ClientCommand : IDbCommand
    {
        private ClientConnection m_oConnection;
        private readonly ClientParameterCollection m_oParameters = new ClientParameterCollection();

        protected ClientCommand(ClientConnection oConnection)
        {
            m_oConnection = oConnection;
            CommandType = CommandType.Text;
            CommandTimeout = 30;
        }

        public string CommandText { get; set; }
        public int CommandTimeout { get; set; }
        public CommandType CommandType { get; set; }
        public IDbTransaction Transaction { get; set; }
        public UpdateRowSource UpdatedRowSource { get; set; }

        public IDbConnection Connection
        {
            get { return m_oConnection; }
            set { m_oConnection = (ClientConnection)value; }
        }

        public IDataParameterCollection Parameters
        {
            get { return m_oParameters; }
        }

        public abstract IDbDataParameter CreateParameter();

        public int ExecuteNonQuery()
        {
            return Run(oCommand => oCommand.ExecuteNonQuery());
        }

        public IDataReader ExecuteReader()
        {
            return Run(oCommand => (IDataReader)oCommand.ExecuteReader());
        }

        public IDataReader ExecuteReader(CommandBehavior eBehavior)
        {
            return Run(oCommand => (IDataReader)oCommand.ExecuteReader(eBehavior));
        }

        public object ExecuteScalar()
        {
            return Run(oCommand => oCommand.ExecuteScalar());
        }

        private T Run<T>(Func<SqliteCommand, T> fnExecute)
        {
            if (CommandType == CommandType.TableDirect)
            {
                throw new NotSupportedException("Only statement text and procedures run on the stand-in client.");
            }
            try
            {
                if (CommandType == CommandType.StoredProcedure)
                {
                    return ClientProcedure.Call(m_oConnection.Sqlite, (SqliteTransaction)Transaction, CommandText, m_oParameters.Cast<IDataParameter>(), fnExecute);
                }
                SqliteCommand oDefinition = ClientProcedure.Definition(m_oConnection.Sqlite, CommandText);
                if (oDefinition != null)
                {
                    return fnExecute(oDefinition);
                }
            }
            catch (SqliteException oException)
            {
                throw m_oConnection.Translate(oException);
            }
            SqliteCommand oCommand = m_oConnection.Sqlite.CreateCommand();
            oCommand.CommandText = m_oConnection.Rewrite(CommandText);
            oCommand.CommandTimeout = CommandTimeout;
            oCommand.Transaction = (SqliteTransaction)Transaction;
            foreach (IDataParameter oParameter in m_oParameters)
            {
                oCommand.Parameters.Add(new SqliteParameter(oParameter.ParameterName, oParameter.Value ?? DBNull.Value));
            }
            try
            {
                return fnExecute(oCommand);
            }
            catch (SqliteException oException)
            {
                throw m_oConnection.Translate(oException);
            }
        }

        /// <summary>
        /// Does nothing in this stub, while the real clients prepare the statement on the server
        /// before it runs.
        /// </summary>
        public void Prepare()
        {
        }

        /// <summary>
        /// Does nothing in this stub, so a statement that is running is not stopped, while
        /// OracleCommand and DB2Command try to cancel the command that is executing.
        /// </summary>
        public void Cancel()
        {
        }

        public void Dispose()
        {
        }
    }
}
