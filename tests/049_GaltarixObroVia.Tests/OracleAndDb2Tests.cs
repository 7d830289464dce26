/*
 * Runs the Oracle and DB2 paths of the data layer against a database made by
 * SqlServerConnectionTests.CreateDatabase, which holds one Batch row, Invoices with BatchID 1.
 * Each test writes a config naming the system, gets the system connection from DorvolinWorkspace,
 * and checks statements, transactions, readers, error codes, script output with parameters, or
 * schema output. One Oracle test loads the client from an ODP.NET installation found in the
 * registry, inside a separate application domain, and gets the names read there back through
 * domain data.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Galtarix.IObroVia;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.ObroVia.Tests
{
    /// <summary>
    /// Oracle and DB2 through the clients the layer loads by name (the stand-ins Oracle.DataAccess and
    /// IBM.Data.DB2), on a database that stubs/SqlServer created in the same SQLite store.
    /// </summary>
    public class OracleAndDb2Tests
    {
        /// <summary>
        /// Lists Batch names in BatchID order by walking the reader until IsEOF, and closes the
        /// reader before returning; on a freshly created database that is just Invoices.
        /// </summary>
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
            // For Oracle the connection's Name is the user ID, not the service.
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            Assert.Equal(DorvolinConnectionTypeEnum.DorvolinConnOracle, oConnection.ConnectionType);
            Assert.Equal("capture", oConnection.Name);
            oConnection.Open();

            oConnection.BeginTransaction();
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (2, 'Orders')", false);
            // The rolled-back insert of BatchID 2 leaves no row; the insert outside a transaction,
            // asked for its count with true, returns 1 and stays, giving Invoices then Claims.
            oConnection.RollbackTransaction();
            Assert.Equal(1, oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, 'Claims')", true));
            Assert.Equal(new[] { "Invoices", "Claims" }, Names(oConnection));

            // Reinserting BatchID 3 and reading a table that does not exist raise OracleException
            // with the duplicate and not-found codes.
            var oDuplicate = Assert.Throws<Dbms.Oracle.OracleException>(() => oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, 'x')", false));
            Assert.Equal(ObroViaErrorEnum.OBROVIA_DUPLICATE, oDuplicate.ObroViaError);
            var oMissing = Assert.Throws<Dbms.Oracle.OracleException>(() => oConnection.GetDataReader("SELECT * FROM NoSuchTable"));
            Assert.Equal(ObroViaErrorEnum.OBROVIA_NOT_FOUND, oMissing.ObroViaError);
            oConnection.Close();

            TestEnvironment.WriteConfig("Database/DBMS", "Oracle", "Oracle/ServiceName", "NOSERVICE", "Oracle/UserID", "capture", "Oracle/Password", "secret");
            // A service name the client does not know surfaces as not-available.
            var oUnknown = Assert.Throws<Dbms.Oracle.OracleException>(() => new DorvolinWorkspace().GetACSystemConnection().Open());
            Assert.Equal(ObroViaErrorEnum.OBROVIA_NOT_AVAILABLE, oUnknown.ObroViaError);
        }

        [Fact]
        public void OracleTextOutput_WritesEachParameterValueInPlaceOfItsOwnName()
        {
            TestEnvironment.WriteConfig("Database/DBMS", "Oracle", "Oracle/ServiceName", "ORCL", "Oracle/UserID", "capture", "Oracle/Password", "secret");
            string strScript = Path.Combine(TestEnvironment.ServerPath, TestEnvironment.UniqueName("PatchDB") + ".sql");
            var oWorkspace = new Dbms.Oracle.AcSystemWorkspace { OutputCommandToText = true, OutputCommandTextFile = strScript };
            IDorvolinConnection oConnection = oWorkspace.CreateConnection();
            DorvolinParameterList oParameters = new DorvolinParameterList();
            oParameters.Add(new DorvolinParameter(":p1", 5, ObroViaDataTypeEnum.dorvolinInt32, DorvolinParameterDirection.DorvolinParamInput, 0));
            // :p1 is a prefix of :p10, so replacing names as plain text would turn :p10 into 50;
            // the expected MoveBatch(5, 7); shows each name is replaced by its own value, with a
            // semicolon after the call.
            oParameters.Add(new DorvolinParameter(":p10", 7, ObroViaDataTypeEnum.dorvolinInt32, DorvolinParameterDirection.DorvolinParamInput, 0));
            oConnection.ExecuteStoredProc("MoveBatch(:p1, :p10)", oParameters, false, false);
            Assert.Contains("MoveBatch(5, 7);", File.ReadAllText(strScript));
        }

        [Fact]
        public void Oracle_TakesTheClientOfTheNewestOdpNetInstallation_WithItsDependencies()
        {
            // A program folder without the client; the client and what it needs in the ODP.NET installation
            // whose DllPath names its Oracle home's bin folder.
            string strProgram = Path.Combine(TestEnvironment.ServerPath, "Program");
            string strHome = Path.Combine(TestEnvironment.ServerPath, "oracle");
            // The client folder sits under the Oracle home as odp.net\bin\4, while the registry's
            // DllPath below points at the home's bin folder.
            string strClient = Path.Combine(strHome, "odp.net", "bin", "4");
            Directory.CreateDirectory(strProgram);
            Directory.CreateDirectory(strClient);
            foreach (string strFile in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
            {
                string strName = Path.GetFileName(strFile);
                // Every DLL of the test folder goes to the program folder except the Oracle client
                // and the SQLite client it needs, which exist only in the client folder.
                File.Copy(strFile, Path.Combine(strName == "Oracle.DataAccess.dll" || strName == "SqliteClient.dll" ? strClient : strProgram, strName), true);
            }
            TestEnvironment.WriteConfig("Database/DBMS", "Oracle", "Oracle/ServiceName", SqlServerConnectionTests.CreateDatabase(), "Oracle/UserID", "capture", "Oracle/Password", "secret");
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Oracle\ODP.NET\4.112.3.0"))
            {
                oKey.SetValue("DllPath", Path.Combine(strHome, "bin"));
            }
            // A domain based on the program folder cannot probe the test folder, so the client can
            // only be found through the ODP.NET installation.
            AppDomain oProgram = AppDomain.CreateDomain("Program", null, new AppDomainSetup { ApplicationBase = strProgram });
            try
            {
                oProgram.DoCallBack(ReadBatchNames);
                // Reads back the names ReadBatchNames stored in that domain.
                Assert.Equal(new[] { "Invoices" }, (string[])oProgram.GetData("Names"));
            }
            finally
            {
                AppDomain.Unload(oProgram);
                // Unloading the domain and removing the Oracle registry tree keep other tests from
                // finding this installation; false means no error if the tree is already gone.
                Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Oracle", false);
            }
        }

        /// <summary>
        /// Runs inside the program domain through DoCallBack, which takes a static method, and
        /// leaves its result as domain data under Names.
        /// </summary>
        private static void ReadBatchNames()
        {
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            oConnection.Open();
            AppDomain.CurrentDomain.SetData("Names", Names(oConnection).ToArray());
            oConnection.Close();
        }

        [Fact]
        public void Db2_RunsAConnectionAStatementAndAReader()
        {
            string strDatabase = SqlServerConnectionTests.CreateDatabase();
            TestEnvironment.WriteConfig("Database/DBMS", "IBM-DB2", "IbmDb2/Server", "db2host:50000", "IbmDb2/Database", strDatabase,
                "IbmDb2/UserID", "capture", "IbmDb2/Password", "secret");
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            Assert.Equal(DorvolinConnectionTypeEnum.DorvolinConnIbmDb2, oConnection.ConnectionType);
            // For DB2 the connection's Name is the database, unlike Oracle's user ID.
            Assert.Equal(strDatabase, oConnection.Name);

            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (2, 'Orders')", false);
            // BatchID 2 is inserted before any transaction; retry caching is switched on before
            // BeginTransaction, and the committed insert and update give Invoices 2020, Orders,
            // Claims in BatchID order.
            oConnection.TransactionCacheRetryEnabled = true;
            oConnection.BeginTransaction();
            oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (3, 'Claims')", false);
            oConnection.Execute("UPDATE Batch SET Name = 'Invoices 2020' WHERE BatchID = 1", false);
            oConnection.CommitTransaction();
            Assert.Equal(new[] { "Invoices 2020", "Orders", "Claims" }, Names(oConnection));

            // A duplicate key on DB2 gives OBROVIA_E_DUPLICATE_PRIMARY_KEY, a different code from
            // Oracle's OBROVIA_DUPLICATE.
            var oDuplicate = Assert.Throws<Dbms.IbmDb2.Db2Exception>(() => oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (2, 'x')", false));
            Assert.Equal(ObroViaErrorEnum.OBROVIA_E_DUPLICATE_PRIMARY_KEY, oDuplicate.ObroViaError);
            oConnection.Close();
        }

        [Fact]
        public void Db2SchemaDump_ReportsOrdinaryIndexesAsNonClustered()
        {
            string strDatabase = SqlServerConnectionTests.CreateDatabase();
            TestEnvironment.WriteConfig("Database/DBMS", "IBM-DB2", "IbmDb2/Server", "db2host:50000", "IbmDb2/Database", strDatabase,
                "IbmDb2/UserID", "capture", "IbmDb2/Password", "secret");
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            oConnection.Execute("CREATE INDEX IX_Batch_Name ON Batch (Name)", false);
            oConnection.Execute("CREATE INDEX IX_Batch_IdName ON Batch (BatchID, Name)", false);
            oConnection.Close();

            // The schema is read after Close, so the call is expected to work without the
            // connection held open.
            string[] astrSchema = oConnection.GetSchema();
            // Both the one-column and the two-column index are listed, and the type lines show 2
            // with no 3.
            Assert.Contains("index_name: IX_Batch_Name", astrSchema);
            Assert.Contains("index_name: IX_Batch_IdName", astrSchema);
            Assert.Contains("type: 2", astrSchema);
            Assert.DoesNotContain("type: 3", astrSchema);
        }
    }
}
