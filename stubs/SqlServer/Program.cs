// Stands in for the SQL Server database server: its start. `SqlServer.exe [-port 1433] [-data DIR] [-user U] [-password P]`
// listens on 127.0.0.1; tests call Program.Start(port, dataDir) in-process and Stop() the server it returns.
using System;
using System.Configuration;
using System.IO;
using System.Threading;

namespace SqlServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            int port = 1433;
            // the folder that the Oracle and DB2 stand-in clients share, else Data beside the program
            string dataDir = Environment.GetEnvironmentVariable("STANDIN_DATA_DIR") ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");
            string user = null, password = null;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i].TrimStart('-', '/').ToLowerInvariant())
                {
                    case "port": port = int.Parse(args[i + 1]); break;
                    case "data": dataDir = args[i + 1]; break;
                    case "user": user = args[i + 1]; break;
                    case "password": password = args[i + 1]; break;
                    default:
                        Console.Error.WriteLine("usage: SqlServer.exe [-port N] [-data DIR] [-user NAME] [-password PWD]");
                        return 2;
                }
            }
            Server server = Start(port, dataDir, user, password);
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:{0}, data folder {1}", server.Port, server.DataDir);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }

        // Starts a server on 127.0.0.1 (port 0 picks a free one: see Server.Port) whose databases are the
        // *.mdf SQLite files in dataDir. The login is the App.config's User/Password unless given here.
        public static Server Start(int port, string dataDir, string user = null, string password = null)
        {
            user = user ?? ConfigurationManager.AppSettings["User"] ?? "sa";
            password = password ?? ConfigurationManager.AppSettings["Password"] ?? "StandIn#1";
            var server = new Server(dataDir, user, password);
            server.Listen(port);
            return server;
        }
    }
}
