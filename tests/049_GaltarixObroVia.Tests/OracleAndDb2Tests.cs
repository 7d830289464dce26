using System.Collections.Generic;
using Galtarix.IObroVia;
using Xunit;

namespace Galtarix.ObroVia.Tests
{
    /// <summary>
    /// Oracle and DB2 through the clients the layer loads by name (the stand-ins Oracle.DataAccess and
    /// IBM.Data.DB2), on a database that stubs/SqlServer created in the same SQLite store.
    /// </summary>
    public class OracleAndDb2Tests
    {
        private static List<string> Names(IDorvolinConnection oConnection)
        {
            List<string> oNames = new List<string>();
            IDorvolinDataReader oReader = oConnection.GetDataReader("SELECT Name FROM Batch ORDER BY BatchID");
            for (; !oReader.IsEOF(); oReader.MoveNextRow())
            {
                oNames.Add((string)oReader.GetFieldValue(0));
            }
            oReader.CloseReader();
            return oNames;
        }

        [Fact]
        public void Oracle_RunsAConnectionAStatementAndAReader()
        {
            string strDatabase = SqlServerConnectionTests.CreateDatabase();
            TestEnvironment.WriteConfig("Database/DBMS", "Oracle", "Oracle/ServiceName", strDatabase, "Oracle/UserID", "capture", "Oracle/Password", "secret");
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            Assert.Equal(DorvolinConnectionTypeEnum.DorvolinConnOracle, oConnection.ConnectionType);
            Assert.Equal("capture", oConnection.Name);
            oConnection.Open();

            oConnection.BeginTransaction();
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (2, 'Orders')", false);
            oConnection.RollbackTransaction();
            Assert.Equal(1, oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, 'Claims')", true));
            Assert.Equal(new[] { "Invoices", "Claims" }, Names(oConnection));

            var oDuplicate = Assert.Throws<Dbms.Oracle.OracleException>(() => oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, 'x')", false));
            Assert.Equal(ObroViaErrorEnum.OBROVIA_DUPLICATE, oDuplicate.ObroViaError);
            var oMissing = Assert.Throws<Dbms.Oracle.OracleException>(() => oConnection.GetDataReader("SELECT * FROM NoSuchTable"));
            Assert.Equal(ObroViaErrorEnum.OBROVIA_NOT_FOUND, oMissing.ObroViaError);
            oConnection.Close();

            TestEnvironment.WriteConfig("Database/DBMS", "Oracle", "Oracle/ServiceName", "NOSERVICE", "Oracle/UserID", "capture", "Oracle/Password", "secret");
            var oUnknown = Assert.Throws<Dbms.Oracle.OracleException>(() => new DorvolinWorkspace().GetACSystemConnection().Open());
            Assert.Equal(ObroViaErrorEnum.OBROVIA_NOT_AVAILABLE, oUnknown.ObroViaError);
        }

        [Fact]
        public void Db2_RunsAConnectionAStatementAndAReader()
        {
            string strDatabase = SqlServerConnectionTests.CreateDatabase();
            TestEnvironment.WriteConfig("Database/DBMS", "IBM-DB2", "IbmDb2/Server", "db2host:50000", "IbmDb2/Database", strDatabase,
                "IbmDb2/UserID", "capture", "IbmDb2/Password", "secret");
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            Assert.Equal(DorvolinConnectionTypeEnum.DorvolinConnIbmDb2, oConnection.ConnectionType);
            Assert.Equal(strDatabase, oConnection.Name);

            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (2, 'Orders')", false);
            oConnection.TransactionCacheRetryEnabled = true;
            oConnection.BeginTransaction();
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, 'Claims')", false);
            oConnection.Execute("UPDATE Batch SET Name = 'Invoices 2020' WHERE BatchID = 1", false);
            oConnection.CommitTransaction();
            Assert.Equal(new[] { "Invoices 2020", "Orders", "Claims" }, Names(oConnection));

            var oDuplicate = Assert.Throws<Dbms.IbmDb2.Db2Exception>(() => oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (2, 'x')", false));
            Assert.Equal(ObroViaErrorEnum.OBROVIA_E_DUPLICATE_PRIMARY_KEY, oDuplicate.ObroViaError);
            oConnection.Close();
        }
    }
}
