/*
 * Plays the CAD host's native side against the factory: it creates a CCSharpJetDbServer and asks
 * it in turn for a Jet connection to the database named by the first argument, commands,
 * parameters, and a command built on a connection the factory did not make. Each request runs
 * through Step, which prints "ok" or the exception, so one failing request does not stop the ones
 * after it. A failed request yields null, and the steps that need its object are skipped. Output
 * is flushed and the process ends with exit code 0 whatever the steps reported.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Autodesk.AutoCAD.OleDb32;

namespace Autodesk.AutoCAD.JetDb32.Tests
{
    /// <summary>
    /// The CAD system's native side: it asks the factory for a connection, commands and parameters and uses
    /// them. Each step prints "ok" or the exception and the OLE DB member that it reached.
    /// </summary>
    static class NativeSide
    {
        /// <summary>
        /// A connection of the host's own making, not one handed out by the factory, with every
        /// member empty; it shows how the factory treats a connection it did not create.
        /// </summary>
        class OtherConnection : IOleDbConnection
        {
            public void Open() { }
            public void Close() { }
            public void Dispose() { }
            public object GetOleDbSchemaTable(Guid schema, object[] restrictions) => null;
            public IOleDbCommand CreateCommand() => null;
            public int State => 0;
        }

        /// <summary>
        /// T is limited to reference types so that a failed call can hand back null, which callers
        /// check before using the object.
        /// </summary>
        static T Step<T>(string name, Func<T> call) where T : class
        {
            try
            {
                T result = call();
                Console.WriteLine($"{name}: ok");
                return result;
            }
            catch (Exception e)
            {
                // TargetSite can be null, hence the null-conditional chain; the line names the
                // exception type, the type and method where it was thrown, and its message.
                Console.WriteLine($"{name}: {e.GetType().Name} in {e.TargetSite?.DeclaringType?.Name} {e.TargetSite}: {e.Message}");
                return null;
            }
        }

        /// <summary>
        /// Wraps an action as a call that returns null so that it goes through the same reporting.
        /// </summary>
        static void Step(string name, Action call) => Step<object>(name, () => { call(); return null; });

        static int Main(string[] args)
        {
            IJetDbMgr oMgr = new CCSharpJetDbServer();
            // args[0] is read inside the lambda, so a missing argument is reported as this step's
            // exception and not as a crash.
            IOleDbConnection oConn = Step("connection", () => oMgr.CreateOleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + args[0]));
            Step("connection without string", () => oMgr.CreateOleDbConnection(""));
            IOleDbCommand oCmd = Step("command", () => oMgr.CreateOleDbCommand("SELECT Name FROM Parts WHERE Size > ?", oConn));
            Step("command of another connection", () => oMgr.CreateOleDbCommand("SELECT Name FROM Parts", new OtherConnection()));
            IOleDbParameter oSize = Step("parameter", () => oMgr.CreateOleDbParameter("Size", (int)OleDbType.Integer));
            IOleDbParameter oUnnamed = Step("unnamed parameter", () => oMgr.CreateOleDbParameter("", (int)OleDbType.Integer));
            if (oUnnamed != null)
                Step("its value", () => { oUnnamed.Value = 10; return oUnnamed.Value; });
            IOleDbCommand oBare = Step("bare command", () => oMgr.CreateOleDbCommand("", new OtherConnection()));
            if (oBare != null)
            {
                Step("command text", () => oBare.CommandText = "SELECT Name FROM Parts WHERE Size > ?");
                Step("parameters", () => oBare.Parameters.Add("Size", (int)OleDbType.Integer));
                Step("execute", () => oBare.ExecuteReader());
            }
            // Flushed first, because Environment.Exit ends the process at once and the last lines
            // could be left in the buffer.
            Console.Out.Flush();
            Environment.Exit(0);
            return 0;
        }
    }
}
