using System;
using System.Data.SqlClient;
using Galtarix.ObroVia;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    #region class DorvolinDatabaseLocker

    /// <summary>
    /// This is an implementation of the abstract DatabaseLocker class.  It is completely specific to MS SQL server.
    /// </summary>
    internal class DatabaseLocker : Galtarix.ObroVia.DatabaseLocker
    {
        #region Constructors

        /// <summary>
        /// This constructor uses the supplied connection string and credential to create
        /// the connection that this class will use to determine access to the lock table.
        /// </summary>
        /// <param name="strConnection">A connection string to the db where the
        /// lock table resides.</param>
        /// <param name="oSqlCredential">The SQL credential used by the connection.</param>
        internal DatabaseLocker(String strConnection, object oSqlCredential)
            : base(strConnection, oSqlCredential)
        {
            m_oConnection = new SqlConnection();
            m_oConnection.ConnectionString = strConnection;
            (m_oConnection as SqlConnection).Credential = (SqlCredential)oSqlCredential;
        }

        #endregion

        #region abstract Implementations

        /// <summary>
        /// Each SQL database has its own command to lock the table.
        /// </summary>
        /// <param name="strMode">The mode of lock to use.</param>
        /// <returns>A string with the lock command ready to be executed.</returns>
        internal override string FormatLockCommand(string strMode)
        {
            // Following SQL statement suppresses all output. The sole purpose of this SQL 
            //  statement is to obtain a lock on the Dorvolin_DbLock table without affecting
            //  any other data in the database.

            string strFormat = @"SELECT 1 FROM {0} WITH ({1}, NOWAIT);";
            // Example: with mode XLOCK this gives "SELECT 1 FROM <lock table> WITH (XLOCK,
            // NOWAIT);", and it fails at once instead of waiting when the table is already locked.
            return string.Format(strFormat, DatabaseLockTableName, strMode);
        }

        /// <summary>
        /// Examines the exception passed to determine if it's a duplicate key exception,
        /// in which case, this method returns true.
        /// </summary>
        /// <param name="oException">The exception to examine.</param>
        /// <returns>True of the exception received is a duplicate key exception if this
        /// DBMS has such a thing, false if not.</returns>
        internal override bool IsDuplicateException(Exception oException)
        {
            // 2714 is the SQL Server error for an object that already exists. It is raised when
            // two processes race to create the lock table.
            return (oException is SqlException && (oException as SqlException).Number == 2714);
        }

        /// <summary>
        /// Examines the exception passed to determine if it's a locking exception,
        /// in which case, this method returns true.
        /// </summary>
        /// <param name="oException">The exception to examine.</param>
        /// <returns>True of the exception received is the exception thrown when the
        /// database table is locked, false if not.</returns>
        internal override bool IsLockingException(Exception oException)
        {
            // 1222 is the SQL Server lock-request-timeout error, which NOWAIT raises when another
            // session already holds the lock.
            return (oException is SqlException && (oException as SqlException).Number == 1222);
        }

        /// <summary>
        /// For MSDE, the format to check for table existence is...
        /// </summary>
        internal override string TableExistsFormat
        {
            get
            {
                return "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME=N'{0}'";
            }
        }
        #endregion

        #region external method

        /// <summary>
        /// Holds the lock inside a transaction that stays open on m_oConnection after return; the
        /// lock lasts until that transaction ends.
        /// </summary>
        public void Lock(bool bExclusive)
        {
            if (m_oConnection.State == System.Data.ConnectionState.Closed)
            {
                m_oConnection.Open();
            }

            // The table must exist before the transaction begins, because the CREATE runs outside
            // it and is not rolled back with it.
            CreateDatabaseLockTable();

            m_oTransaction = m_oConnection.BeginTransaction();

            try
            {
                // The value is in milliseconds, so this is 1.8 seconds.
                string strSetLockTimeout = "SET LOCK_TIMEOUT 1800";

                Execute(strSetLockTimeout);

                // XLOCK blocks all other lockers. A SERIALIZABLE read lock can be shared by other
                // shared lockers but blocks an exclusive one.
                string strMode = bExclusive ? "XLOCK" : "SERIALIZABLE";
                string strLockCmd = FormatLockCommand(strMode);

                Execute(strLockCmd);
            }
            catch (Exception e)
            {
                // Ends the transaction (and drops it), so a later Lock or Unlock does not meet it.
                Unlock();

                bool bIsLockingException = this.IsLockingException(e);

                if (bIsLockingException)
                {
                    // A lock conflict becomes the product's DatabaseLocked error with a
                    // user-facing resource message; any other failure is rethrown unchanged.
                    MsSqlException.MsqlRaiseWithResource(ObroViaErrorEnum.eDatabase_Operation_General_DatabaseLocked, "AllGaltarixApplications");
                }
                else
                {
                    throw;
                }
            }
        }
        #endregion

        #region protected method
        /// <summary>
        /// This method will attempt to create the lock table (Dorvolin_DbLock) and insert one row into it.
        /// </summary>
        /// <exception cref="">A OBROVIA_DUPLICATEKEY will not be thrown by this method if the lock
        /// table already exists.  All other exceptions may be thrown.</exception>
        protected void CreateDatabaseLockTable()
        {
            try
            {
                if (IsLockTableCreated())
                {
                    return;
                }

                /// The lock table does not exist yet, so try to create it.
                string strCreateLockTable = string.Format("CREATE TABLE {0} ( A INT )", DatabaseLockTableName);

                Execute(strCreateLockTable);

                // The single row gives the lock SELECT something to lock; on an empty table the
                // table hint would lock no row.
                string strInitialInsert = string.Format("INSERT INTO {0} (A) VALUES (1)", DatabaseLockTableName);

                Execute(strInitialInsert);
            }
            catch (Exception e)
            {
                // Losing the creation race to another process is expected and ignored.
                bool bIsDuplicateException = this.IsDuplicateException(e);

                //in this case we simply want to fail silently, when we try to create lock table that already exists
                if (!bIsDuplicateException)
                {
                    throw;
                }
            }
        }

        #endregion
    }
    #endregion
}
