/*
 * Drives the SQL Server system workspace through its configuration file. Each test either reuses
 * the configuration that SqlServerConnectionTests.CreateDatabase writes or writes its own. It then
 * asks the workspace to create, back up, restore, lock or open databases and checks the names and
 * rows that the resulting connections report. Each configuration write comes before the workspace
 * calls that should see it. The schema test also shows a dump taken through a connection that is
 * never explicitly opened.
 */
using System.IO;
using Galtarix.IObroVia;
using Xunit;

namespace Galtarix.ObroVia.Tests
{
    /// <summary>The SQL Server system workspace, the database lock and the schema dump against stubs/SqlServer.</summary>
    public class SystemWorkspaceTests
    {
        [Fact]
        public void Workspace_CreatesDatabases_AndMainAndStatisticsConnections()
        {
            // The main database is created first, with its one Batch row. The statistics database
            // is then created from a second configuration that names only it.
            string strDatabase = SqlServerConnectionTests.CreateDatabase();
            string strStats = TestEnvironment.UniqueName("Stats");
            TestEnvironment.WriteConfig("Database/DBMS", "SQL-Server", "SqlServer/Server", TestEnvironment.ServerName, "SqlServer/Database", strStats,
                "SqlServer/Authentication", "SqlServer", "SqlServer/UserID", TestEnvironment.User, "SqlServer/Password", TestEnvironment.Password);
            // The workspace creates the database named under SqlServer/Database, here the
            // statistics name, and returns a connection that reports that name.
            IDorvolinConnection oCreated = new Dbms.MsSql.AcSystemWorkspace().CreateDatabase(new DorvolinConfig());
            Assert.Equal(strStats, oCreated.Name);
            oCreated.Close();

            // The combined configuration names the main database under SqlServer and the
            // statistics database under StatsSqlServer, with Stats/UseSeparateDB set to 1. Under
            // it, CreateConnection and CreateStatsConnection report the two different names.
            TestEnvironment.WriteConfig("Database/DBMS", "SQL-Server", "SqlServer/Server", TestEnvironment.ServerName, "SqlServer/Database", strDatabase,
                "SqlServer/Authentication", "SqlServer", "SqlServer/UserID", TestEnvironment.User, "SqlServer/Password", TestEnvironment.Password,
                "Stats/UseSeparateDB", "1", "Stats/DBMS", "SQL-Server", "StatsSqlServer/Server", TestEnvironment.ServerName, "StatsSqlServer/Database", strStats,
                "StatsSqlServer/Authentication", "SqlServer", "StatsSqlServer/UserID", TestEnvironment.User, "StatsSqlServer/Password", TestEnvironment.Password);
            var oWorkspace = new Dbms.MsSql.AcSystemWorkspace();
            IDorvolinConnection oMain = oWorkspace.CreateConnection();
            IDorvolinConnection oStats = oWorkspace.CreateStatsConnection();
            oMain.Open();
            oStats.Open();
            Assert.Equal(strDatabase, oMain.Name);
            Assert.Equal(strStats, oStats.Name);
            Assert.Equal(1, SqlServerConnectionTests.Count(oMain, "SELECT COUNT(*) FROM Batch"));
            // A creating connection from a configuration starts on master.
            IDorvolinConnection oMaster = oWorkspace.CreateConnection(new DorvolinConfig());
            oMaster.Open();
            Assert.Equal("master", oMaster.Name);
            foreach (IDorvolinConnection oConnection in new[] { oMain, oStats, oMaster })
            {
                oConnection.Close();
            }
        }

        [Fact]
        public void Backup_ThenOpenOldDatabaseAndOpenForUpgrade_RestoreTheData()
        {
            string strDatabase = SqlServerConnectionTests.CreateDatabase();
            var oWorkspace = new Dbms.MsSql.AcSystemWorkspace();
            // Backup writes the file that the configuration's SqlServerBackupFile names; for
            // database X the file name is X.dat.
            oWorkspace.Backup();

            IDorvolinConfig oConfig = new DorvolinConfig();
            string strBackup = oConfig.SqlServerBackupFile;
            Assert.True(File.Exists(strBackup), strBackup);
            Assert.Equal(strDatabase + ".dat", Path.GetFileName(strBackup));

            // The backup is restored under the database name with Old appended, and it still holds
            // the one seeded row.
            IDorvolinConnection oOld = oWorkspace.OpenOldDatabase(oConfig, strBackup);
            Assert.Equal(strDatabase + "Old", oOld.Name);
            Assert.Equal(1, SqlServerConnectionTests.Count(oOld, "SELECT COUNT(*) FROM Batch"));
            oOld.Close();

            // Backup dropped the database, so the upgrade restores it from the backup.
            IDorvolinConnection oUpgrade = oWorkspace.OpenForUpgrade();
            Assert.Equal(strDatabase, oUpgrade.Name);
            Assert.Equal(1, SqlServerConnectionTests.Count(oUpgrade, "SELECT COUNT(*) FROM Batch"));
            oUpgrade.Close();
            // Once it exists, it is opened as it is.
            IDorvolinConnection oAgain = oWorkspace.OpenForUpgrade();
            Assert.Equal(strDatabase, oAgain.Name);
            oAgain.Close();
        }

        [Fact]
        public void ExclusiveConnection_LocksTheDatabase_AndASecondLockIsRefused()
        {
            SqlServerConnectionTests.CreateDatabase();
            // Exclusive is set on the workspace, so both connections it hands out ask for the
            // lock. The second is refused while the first is open and succeeds once the first
            // closes.
            DorvolinWorkspace oWorkspace = new DorvolinWorkspace { Exclusive = true };
            IDorvolinConnection oFirst = oWorkspace.GetACSystemConnection();
            oFirst.Open();

            IDorvolinConnection oSecond = oWorkspace.GetACSystemConnection();
            var oRefused = Assert.Throws<Dbms.MsSql.MsSqlException>(() => oSecond.Open());
            Assert.Equal(ObroViaErrorEnum.eDatabase_Operation_General_DatabaseLocked, oRefused.ObroViaError);
            Assert.Contains("Close all", oRefused.Message);
            // A shared connection is not held up by the lock.
            IDorvolinConnection oShared = new DorvolinWorkspace().GetACSystemConnection();
            Assert.Equal(1, SqlServerConnectionTests.Count(oShared, "SELECT COUNT(*) FROM Batch"));
            oShared.Close();

            oFirst.Close();
            oSecond.Open();
            oSecond.Close();
        }

        [Fact]
        public void GetSchema_DumpsTablesColumnsAndKeys()
        {
            SqlServerConnectionTests.CreateDatabase();
            IDorvolinConnection oConnection = new DorvolinWorkspace().GetACSystemConnection();
            // The dump comes back as lines of section headers and NAME: value entries, and the
            // connection is left closed afterwards.
            string[] astrSchema = oConnection.GetSchema();
            Assert.Contains("*** Tables ***", astrSchema);
            Assert.Contains("TABLE_NAME: Batch", astrSchema);
            Assert.Contains("COLUMN_NAME: Name", astrSchema);
            Assert.Contains("*** PrimaryKeys ***", astrSchema);
            Assert.False(oConnection.IsOpen());
        }
    }
}
