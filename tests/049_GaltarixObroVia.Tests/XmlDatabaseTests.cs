using System.Data;
using System.IO;
using Galtarix.IObroVia;
using Xunit;

namespace Galtarix.ObroVia.Tests
{
    /// <summary>The XML database: an XML DataSet file run through the connection's own SQL interpreter.</summary>
    public class XmlDatabaseTests
    {
        private static string WriteBatchDatabase()
        {
            DataSet oDataSet = new DataSet("BatchRuntime");
            DataTable oBatch = oDataSet.Tables.Add("Batch");
            oBatch.Columns.Add("BatchID", typeof(int));
            oBatch.Columns.Add("Name", typeof(string));
            oBatch.Columns.Add("Priority", typeof(int));
            oBatch.PrimaryKey = new[] { oBatch.Columns["BatchID"] };
            oBatch.Rows.Add(1, "Invoices", 5);
            oBatch.Rows.Add(2, "Orders", 3);
            string strFile = Path.Combine(Path.GetTempPath(), TestEnvironment.UniqueName("batch") + ".xml");
            oDataSet.WriteXml(strFile, XmlWriteMode.WriteSchema);
            return strFile;
        }

        private static string[] Names(IDorvolinDataReader oReader)
        {
            var oNames = new System.Collections.Generic.List<string>();
            for (; !oReader.IsEOF(); oReader.MoveNextRow())
            {
                oNames.Add((string)oReader.GetFieldValue(1));
            }
            oReader.CloseReader();
            return oNames.ToArray();
        }

        [Fact]
        public void SelectInsertUpdateDelete_AreWrittenBackOnClose()
        {
            string strFile = WriteBatchDatabase();
            IDorvolinConnection oConnection = new DorvolinWorkspace().OpenFileDatabase(strFile, null);
            Assert.Equal(DorvolinVersionEnum.OBROVIA_VERSION_60, oConnection.Version);

            oConnection.Execute("INSERT INTO Batch (BatchID, Name, Priority) VALUES (3, 'Claims', 9)", false);
            oConnection.Execute("UPDATE Batch SET Name = 'Big orders' WHERE BatchID = 2", false);
            oConnection.Execute("DELETE FROM Batch WHERE BatchID = 1", false);
            Assert.Equal(new[] { "Big orders", "Claims" }, Names(oConnection.GetDataReader("SELECT BatchID, Name FROM Batch ORDER BY Priority")));
            oConnection.Close();

            IDorvolinConnection oReopened = new DorvolinWorkspace().OpenFileDatabase(strFile, null);
            Assert.Equal(new[] { "Claims", "Big orders" }, Names(oReopened.GetDataReader("SELECT BatchID, Name FROM Batch ORDER BY Priority DESC")));
            IDorvolinDataReader oReader = oReopened.GetDataReader("SELECT * FROM Batch WHERE Priority > 5");
            Assert.Equal(3, oReader.GetFieldCount());
            Assert.Equal(3, oReader.GetFieldValue(0));
            Assert.False(oReader.MoveNextRow());
        }

        [Fact]
        public void StatementsOfTheWrongKind_AreRefused_AndLeaveTheFileUnchanged()
        {
            string strFile = WriteBatchDatabase();
            string strBefore = File.ReadAllText(strFile);
            IDorvolinConnection oConnection = new DorvolinWorkspace().OpenFileDatabase(strFile, null);

            var oSelect = Assert.Throws<ObroViaException>(() => oConnection.Execute("SELECT Name FROM Batch", false));
            Assert.Equal(ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE, oSelect.ObroViaError);
            var oDelete = Assert.Throws<ObroViaException>(() => oConnection.GetDataReader("DELETE FROM Batch WHERE BatchID = 1"));
            Assert.Equal(ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE, oDelete.ObroViaError);
            // An insert must give every column.
            Assert.Throws<ObroViaException>(() => oConnection.Execute("INSERT INTO Batch (BatchID, Name) VALUES (4, 'x')", false));
            var oSyntax = Assert.Throws<ObroViaException>(() => oConnection.Execute("INSERT INTO Batch BatchID VALUES (4)", false));
            Assert.EndsWith("The SQL statement is not valid for an XML database.", oSyntax.Message);

            oConnection.Close();
            Assert.Equal(strBefore, File.ReadAllText(strFile));
        }
    }
}
