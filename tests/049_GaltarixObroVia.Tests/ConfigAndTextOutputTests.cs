/*
 * Checks the configuration object against the XML file that stores it, and a workspace that writes
 * its SQL to a script file instead of sending it to a server. The first test writes settings
 * through one object, reads them through a second, then has a third writer change the file under
 * the second. The second test adds an AES setting and key file so stored passwords are encrypted.
 * The third runs statements through a text-output connection and checks the script it leaves.
 */
using System.IO;
using Galtarix.IObroVia;
using Xunit;

namespace Galtarix.ObroVia.Tests
{
    /// <summary>The configuration file, and a patch written to PatchDB.sql instead of being run.</summary>
    public class ConfigAndTextOutputTests
    {
        [Fact]
        public void Config_IsStoredInGaltarixCaptureConfig_AndReadPerDatabaseSystem()
        {
            // Starts from the file WriteConfig writes with no overrides, where the database is not
            // yet marked installed.
            TestEnvironment.WriteConfig();
            IDorvolinConfig oConfig = new DorvolinConfig();
            Assert.False(oConfig.IsDatabaseInstalled);

            oConfig.SetDbmsSqlServer("dbhost", "Capture", true, "capture", "pa'ss");
            // Choosing the database system and its login does not mark the database installed;
            // that flag is set on its own below.
            Assert.False(oConfig.IsDatabaseInstalled);
            oConfig.IsDatabaseInstalled = true;
            oConfig.BatchStorageOption = true;
            // Each setter writes through to the file at once, and the apostrophe is stored
            // unescaped, as XML text allows.
            Assert.Contains("<Password>pa'ss</Password>", File.ReadAllText(TestEnvironment.ConfigFile));

            // A second object, built with the current time, reads the file back; SqlAuthentication
            // true comes back as the mode name SqlServer.
            IDorvolinConfig oRead = new DorvolinConfig(System.DateTime.Now);
            Assert.True(oRead.IsDBMSSqlServer && oRead.IsDatabaseInstalled && oRead.BatchStorageOption && oRead.SqlAuthentication);
            Assert.Equal("SqlServer", oRead.SqlAuthenticationMode);
            Assert.Equal("dbhost", oRead.DatabaseServer);
            Assert.Equal("Capture", oRead.DatabaseName);
            Assert.Equal("pa'ss", oRead.SqlPassword);
            Assert.Equal("SQL-Server", oRead.StatsDBMS);

            // The same object sees the file change when another writer changes it.
            new DorvolinConfig().SetDbmsOracle("ORCL", "capture", "secret");
            // Moves the file's write time five seconds ahead so the already loaded oRead sees a
            // newer file; the Oracle service then reads as DatabaseServer and the user as
            // DatabaseName.
            File.SetLastWriteTime(TestEnvironment.ConfigFile, System.DateTime.Now.AddSeconds(5));
            Assert.True(oRead.IsDBMSOracle);
            Assert.Equal("ORCL", oRead.DatabaseServer);
            Assert.Equal("capture", oRead.DatabaseName);
            Assert.Equal("Oracle", oRead.StatsDBMS);
        }

        [Fact]
        public void CustomKey_EncryptsThePasswordsInTheConfigFile()
        {
            TestEnvironment.WriteConfig("Database/DBMS", "IBM-DB2");
            // Both the file naming the algorithm and IV and the key file sit under the server
            // path; with both present, the password below is stored encrypted.
            string strACConfig = Path.Combine(TestEnvironment.ServerPath, "Config", "ACConfig.xml");
            string strKeyFile = Path.Combine(TestEnvironment.ServerPath, "GaltarixCapture.key");
            Directory.CreateDirectory(Path.GetDirectoryName(strACConfig));
            var oAes = System.Security.Cryptography.Aes.Create();
            File.WriteAllText(strACConfig, "<ACConfig><PasswordEncryptionAlgorithm>AES</PasswordEncryptionAlgorithm><PasswordInitializationVector>"
                + System.Convert.ToBase64String(oAes.IV) + "</PasswordInitializationVector></ACConfig>");
            File.WriteAllText(strKeyFile, System.Convert.ToBase64String(oAes.Key) + "\n");
            try
            {
                new DorvolinConfig().Db2Password = "secret";
                Assert.DoesNotContain("secret", File.ReadAllText(TestEnvironment.ConfigFile));
                Assert.Equal("secret", new DorvolinConfig().Db2Password);

                // Without the key the stored text is all there is.
                File.Delete(strKeyFile);
                // Without the key, a fresh object returns the stored encrypted text, not the
                // password.
                Assert.NotEqual("secret", new DorvolinConfig().Db2Password);
            }
            finally
            {
                // Removes both files so later tests run without the encryption setting.
                File.Delete(strACConfig);
                File.Delete(strKeyFile);
            }
        }

        [Fact]
        public void TextOutputConnection_WritesThePatchScript_WithoutAServer()
        {
            TestEnvironment.WriteConfig("Database/DBMS", "SQL-Server", "SqlServer/Server", "127.0.0.1,1", "SqlServer/Database", "Capture",
                "SqlServer/Authentication", "SqlServer", "SqlServer/UserID", "sa", "SqlServer/Password", "x");
            string strScript = Path.Combine(TestEnvironment.ServerPath, TestEnvironment.UniqueName("PatchDB") + ".sql");
            var oWorkspace = new Dbms.MsSql.AcSystemWorkspace();
            oWorkspace.OutputCommandToText = true;
            oWorkspace.OutputCommandTextFile = strScript;
            // Setting the file on the workspace also sets the static file of the shared
            // text-output utility.
            Assert.EndsWith("PatchDB.sql", Dbms.TextOutputUtility.TextOutputFile);

            IDorvolinConnection oConnection = oWorkspace.CreateConnection();
            oConnection.Execute("ALTER TABLE Batch ADD Priority INT", false);
            oConnection.Execute("DROP VIEW vBatch", false);
            // The same DROP VIEW is sent twice, but the script keeps it once, and the EXECUTE AS
            // statement is not written at all.
            oConnection.Execute("DROP VIEW vBatch", false);
            oConnection.Execute("EXECUTE AS USER='KCSystemDbUser'", false);
            IDorvolinDataReader oReader = oConnection.GetDataReader(
                "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = N'vBatch' AND TABLE_TYPE = N'VIEW'");
            // A query still returns a reader while output goes to text; this view-existence count
            // reads 0.
            Assert.Equal(0, oReader.GetFieldValue(0));

            string strText = File.ReadAllText(strScript);
            // The script opens with the sqlcmd directive to stop on the first error, then USE
            // Capture, and ends each statement with GO; carriage returns are stripped so the
            // checks hold for either line ending.
            Assert.StartsWith(":ON ERROR EXIT", strText);
            Assert.Contains("USE Capture\n", strText.Replace("\r", ""));
            Assert.Contains("ALTER TABLE Batch ADD Priority INT\nGO\nDROP VIEW vBatch\nGO\n", strText.Replace("\r", ""));
            Assert.Equal(strText.IndexOf("DROP VIEW"), strText.LastIndexOf("DROP VIEW"));
            Assert.DoesNotContain("KCSystemDbUser", strText);
        }
    }
}
