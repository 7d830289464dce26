/*
 * Sets up one temporary server folder per test domain, registers it as the ServerPath setting, and
 * starts a local SQL Server on first use. Every test therefore shares the folder, the
 * configuration file inside it and the one server. WriteConfig rebuilds the whole configuration
 * file on each call, so the latest call decides which database the next connection uses. Tests run
 * one at a time because parallelization is switched off for the assembly. When the domain unloads,
 * a handler stops the server and deletes the folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Galtarix.RENLETEC.Configuration;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Galtarix.ObroVia.Tests
{
    /// <summary>
    /// The server folder (ServerPath in the registry) that holds GaltarixCapture.config, and one
    /// stubs/SqlServer on a free port whose data folder the Oracle and DB2 stand-ins share.
    /// </summary>
    internal static class TestEnvironment
    {
        internal const string User = "sa";
        internal const string Password = "StandIn#1";
        private static SqlServer.Server sm_oServer;

        /// <summary>
        /// Initialized when the class is first used, so the folder and the registry setting exist
        /// before any configuration is written.
        /// </summary>
        internal static readonly string ServerPath = CreateServerPath();

        private static string CreateServerPath()
        {
            // A GUID in the name gives each run its own folder under the temp path.
            string strPath = Path.Combine(Path.GetTempPath(), "obrovia-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(strPath);
            AscentInfo.SetRegistrySetting("ServerPath", strPath, true);
            // Cleanup is tied to the domain unloading. An IOException during deletion is
            // swallowed, so the folder can remain on disk.
            AppDomain.CurrentDomain.DomainUnload += (oSender, oArgs) =>
            {
                if (sm_oServer != null)
                {
                    sm_oServer.Stop();
                }
                try
                {
                    Directory.Delete(strPath, true);
                }
                catch (IOException)
                {
                }
            };
            // The registry write must be what AscentInfo.ServerPath reads back; a failure here
            // surfaces from the class's static initialization.
            Assert.Equal(strPath, AscentInfo.ServerPath);
            return strPath;
        }

        internal static string ConfigFile
        {
            get { return Path.Combine(ServerPath, DorvolinConfig.ConfigFileName); }
        }

        internal static SqlServer.Server Server
        {
            get
            {
                // Started lazily on first access, with port 0 passed to Start and the real port
                // read back later from Server.Port. The data folder is exported as an environment
                // variable before the start.
                if (sm_oServer == null)
                {
                    string strData = Path.Combine(ServerPath, "Data");
                    Environment.SetEnvironmentVariable("STANDIN_DATA_DIR", strData);
                    sm_oServer = SqlServer.Program.Start(0, strData, User, Password);
                }
                return sm_oServer;
            }
        }

        internal static string ServerName
        {
            // Host and port are joined with a comma, the form SQL Server connection strings use to
            // give a port.
            get { return "127.0.0.1," + Server.Port; }
        }

        /// <summary>Writes the configuration file from "Group/Key", value pairs.</summary>
        internal static void WriteConfig(params string[] astrPairs)
        {
            XElement oRoot = new XElement("DorvolinConfig");
            // Arguments are read in pairs, "Group/Key" at even indexes and the value right after,
            // so the count must be even. A group element is created on first use and reused after
            // that, so SqlServer/Server and SqlServer/Database end up under one SqlServer element.
            for (int i = 0; i < astrPairs.Length; i += 2)
            {
                // Only the first two segments are used, so each key needs a slash.
                string[] astrPath = astrPairs[i].Split('/');
                XElement oGroup = oRoot.Element(astrPath[0]);
                if (oGroup == null)
                {
                    oRoot.Add(oGroup = new XElement(astrPath[0]));
                }
                oGroup.Add(new XElement(astrPath[1], astrPairs[i + 1]));
            }
            File.WriteAllText(ConfigFile, oRoot.ToString());
            // Moving the write time forward makes consecutive writes differ in time stamp even
            // when they happen within the same second.
            File.SetLastWriteTime(ConfigFile, DateTime.Now.AddSeconds(1));
        }

        /// <summary>A SQL Server configuration whose main database is strDatabase.</summary>
        internal static void WriteSqlServerConfig(string strDatabase, string strPassword = Password)
        {
            WriteConfig("Database/DBMS", "SQL-Server", "SqlServer/Server", ServerName, "SqlServer/Database", strDatabase,
                "SqlServer/Authentication", "SqlServer", "SqlServer/UserID", User, "SqlServer/Password", strPassword);
        }

        internal static string UniqueName(string strPrefix)
        {
            // The prefix is followed by eight hex characters of a new GUID, so for example Capture
            // becomes Capture plus eight characters.
            return strPrefix + Guid.NewGuid().ToString("N").Substring(0, 8);
        }
    }
}
