/*
 * Runs a database connection against a freshly created SQL Server database. CreateDatabase writes
 * a configuration naming a unique database, creates that database through the system workspace and
 * seeds a Batch table with one row. Each test then gets its own connection from that
 * configuration. Count reads the first field of a query's first row, and Parameters packs
 * parameters into a list. Both are shared with the workspace tests. The assertions depend on the
 * order of the steps, since each row count includes what earlier statements in the same test left
 * behind.
 */
using Galtarix.IObroVia;
using Xunit;

namespace Galtarix.ObroVia.Tests
{
    /// <summary>Connections to SQL Server (stubs/SqlServer) opened from the configuration.</summary>
    public class SqlServerConnectionTests
    {
        /// <summary>Configures a new database, creates it with the system workspace and returns its name.</summary>
        internal static string CreateDatabase()
        {
            // The random suffix gives each call its own database, so a test does not see rows that
            // another test left.
            string strDatabase = TestEnvironment.UniqueName("Capture");
            // The workspace below is handed a fresh DorvolinConfig, so the configuration file is
            // written first.
            TestEnvironment.WriteSqlServerConfig(strDatabase);
            IDorvolinConnection oConnection = new Dbms.MsSql.AcSystemWorkspace().CreateDatabase(new DorvolinConfig());
            oConnection.Execute("CREATE TABLE Batch (BatchID INT PRIMARY KEY, Name NVARCHAR(50))", false);
            // The single seeded row, ID 1, is the baseline that later counts build on: 2 rows
            // after AddBatch, then 3 after the committed insert.
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (1, N'Invoices')", false);
            // The creating connection is closed here, so each test opens its own connection from
            // the same configuration.
            oConnection.Close();
            return strDatabase;
        }

        /// <summary>
        /// Reads field 0 without calling MoveNextRow first, which relies on the reader already
        /// sitting on the first row, as the procedure reader below also shows. A COUNT(*) query
        /// yields one row, so the reader is closed straight away, and Convert.ToInt32 accepts
        /// whatever numeric type the field holds.
        /// </summary>
        internal static int Count(IDorvolinConnection oConnection, string strSQL)
        {
            IDorvolinDataReader oReader = oConnection.GetDataReader(strSQL);
            int nCount = System.Convert.ToInt32(oReader.GetFieldValue(0));
            oReader.CloseReader();
            return nCount;
        }

        /// <summary>
        /// Adds the parameters in argument order; with no arguments the list comes back empty.
        /// </summary>
        private static DorvolinParameterList Parameters(params DorvolinParameter[] aoParameters)
        {
            DorvolinParameterList oList = new DorvolinParameterList();
            foreach (DorvolinParameter oParameter in aoParameters)
            {
                oList.Add(oParameter);
            }
            return oList;
        }

        [Fact]
        public void Connection_RunsStatementsProceduresAndReaders_InAndOutOfTransactions()
        {
            CreateDatabase();
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            oConnection.Open();

            // One row has BatchID 1, so the update changes one row and Execute returns 1.
            Assert.Equal(1, oConnection.Execute("UPDATE Batch SET Name = N'Invoices 2020' WHERE BatchID = 1", true));
            oConnection.Execute("CREATE PROCEDURE AddBatch @BatchID INT, @Name NVARCHAR(50) AS INSERT INTO Batch (BatchID, Name) VALUES (@BatchID, @Name)", false);
            // One parameter name is bare and the other has an @ prefix. Both reach the procedure,
            // and the value containing an apostrophe is read back unchanged below.
            oConnection.ExecuteStoredProc("AddBatch", Parameters(
                new DorvolinParameter("BatchID", 2, ObroViaDataTypeEnum.dorvolinInt32, DorvolinParameterDirection.DorvolinParamInput, 0),
                new DorvolinParameter("@Name", "O'Brien", ObroViaDataTypeEnum.DorvolinTypeChar, DorvolinParameterDirection.DorvolinParamInput, 50)), false, false);

            oConnection.Execute("CREATE PROCEDURE ListBatches @MinID INT AS SELECT BatchID, Name FROM Batch WHERE BatchID >= @MinID ORDER BY BatchID", false);
            // MinID 1 selects both rows in ID order. The reader starts on row 1, renamed by the
            // update, then MoveNextRow reaches row 2 and then returns false.
            IDorvolinDataReader oReader = oConnection.GetDataReaderFromStoredPro("ListBatches", Parameters(
                new DorvolinParameter("MinID", 1, ObroViaDataTypeEnum.dorvolinInt32, DorvolinParameterDirection.DorvolinParamInput, 0)), false);
            Assert.Equal("BatchID", oReader.GetFieldName(0));
            Assert.Equal("Invoices 2020", oReader.GetFieldValue(1));
            Assert.True(oReader.MoveNextRow());
            Assert.Equal("O'Brien", oReader.GetFieldValue(1));
            Assert.False(oReader.MoveNextRow());
            oReader.CloseReader();

            // A scalar function is read like a one-column result, with its value in field 0.
            oReader = oConnection.GetDataReaderFromFunction("UPPER", Parameters(
                new DorvolinParameter("Text", "O'Brien", ObroViaDataTypeEnum.DorvolinTypeChar, DorvolinParameterDirection.DorvolinParamInput, 50)));
            Assert.Equal("O'BRIEN", oReader.GetFieldValue(0));
            oReader.CloseReader();

            oConnection.Execute("CREATE PROCEDURE CountBatches @Count INT OUTPUT AS SELECT @Count = COUNT(*) FROM Batch", false);
            // The output parameter starts as null. After the call it holds the row count, which is
            // 2 here: the seeded row plus the AddBatch row.
            DorvolinParameterList oOutput = Parameters(
                new DorvolinParameter("Count", null, ObroViaDataTypeEnum.dorvolinInt32, DorvolinParameterDirection.DorvolinParamOutput, 0));
            oConnection.ExecuteStoredProc("CountBatches", oOutput, true, false);
            Assert.Equal(2, oOutput.GetParameter("Count").Value);

            // Inside the transaction the connection already sees its own uncommitted insert (3
            // rows). After the rollback the count is back to 2.
            oConnection.BeginTransaction();
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, N'Claims')", false);
            Assert.Equal(3, Count(oConnection, "SELECT COUNT(*) FROM Batch"));
            oConnection.RollbackTransaction();
            Assert.Equal(2, Count(oConnection, "SELECT COUNT(*) FROM Batch"));

            // A nested BeginTransaction is refused with ErrTransactionExists, but the outer
            // transaction stays usable: its insert commits and the count reaches 3.
            oConnection.BeginTransaction();
            var oNested = Assert.Throws<ObroViaException>(() => oConnection.BeginTransaction());
            Assert.Equal(ObroViaErrorEnum.ErrTransactionExists, oNested.ObroViaError);
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, N'Claims')", false);
            oConnection.CommitTransaction();
            Assert.False(oConnection.IsInTransaction());
            Assert.Equal(3, Count(oConnection, "SELECT COUNT(*) FROM Batch"));

            // ID 3 now exists, so this insert breaks the primary key, and the server error arrives
            // as an MsSqlException mapped to DuplicateKey.
            var oDuplicate = Assert.Throws<Dbms.MsSql.MsSqlException>(() => oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, N'again')", false));
            Assert.Equal(ObroViaErrorEnum.eDatabase_Operation_General_DuplicateKey, oDuplicate.ObroViaError);
            oConnection.Close();
        }

        [Fact]
        public void WrongPassword_IsRefused()
        {
            string strDatabase = CreateDatabase();
            TestEnvironment.WriteSqlServerConfig(strDatabase, "wrong password");
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            var oException = Assert.Throws<Dbms.MsSql.MsSqlException>(() => oConnection.Open());
            Assert.Equal(ObroViaErrorEnum.eObroVia_Dbms_MsSql_ConnectionOpen_E_INCORRECTPASSWORD, oException.ObroViaError);
            Assert.False(oConnection.IsOpen());
        }

        [Fact]
        public void TransactionCache_RunsTheCachedStatementsAtCommit()
        {
            CreateDatabase();
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            IDorvolinConnection oOther = new DorvolinWorkspace().GetACSystemConnection();
            oConnection.Open();
            oConnection.TransactionCacheRetryEnabled = true;
            Assert.True(oConnection.TransactionCacheRetryEnabled);

            oConnection.BeginTransaction();
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (2, N'Orders')", false);
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, N'Claims')", false);
            Assert.Contains("N'Claims'", oConnection.DumpTransCache());
            Assert.Equal(1, Count(oOther, "SELECT COUNT(*) FROM Batch"));
            oConnection.CommitTransaction();
            Assert.Equal(3, Count(oOther, "SELECT COUNT(*) FROM Batch"));

            // A procedure's embedded output parameter is a variable of the cached batch; the batch
            // may only run as a whole, at commit.
            oConnection.Execute("CREATE PROCEDURE NextBatchID @ID INT OUTPUT AS SELECT @ID = MAX(BatchID) + 1 FROM Batch", false);
            oConnection.BeginTransaction();
            oConnection.ExecuteStoredProc("NextBatchID", Parameters(
                new DorvolinParameter("ID", 0, ObroViaDataTypeEnum.dorvolinInt32, DorvolinParameterDirection.EMBEDEDOUTPUT, 0)), false, false);
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (@ID, N'Next')", false);
            var oPartial = Assert.Throws<ObroViaException>(() => oConnection.FlushTransactionCache());
            Assert.Equal(ObroViaErrorEnum.eFLUSH_NoCommitOccurred, oPartial.ObroViaError);
            oConnection.CommitTransaction();
            Assert.Equal(1, Count(oOther, "SELECT COUNT(*) FROM Batch WHERE BatchID = 4 AND Name = N'Next'"));

            oConnection.BeginTransaction();
            oConnection.Execute("DELETE FROM Batch", false);
            oConnection.RollbackTransaction();
            Assert.Equal(4, Count(oOther, "SELECT COUNT(*) FROM Batch"));
            oConnection.Close();
            oOther.Close();
        }
    }
}
