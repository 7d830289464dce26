using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Xunit;

namespace Autodesk.AutoCAD.JetDb32.Tests
{
    /// <summary>Runs NativeSide.cs once; Mono's System.Data.OleDb throws "not implemented" from each member.</summary>
    public class NativeSideRun
    {
        public readonly string[] Lines;

        public NativeSideRun()
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "008_AutodeskAutoCAD.Tests.exe");
            var start = new ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, $"\"{exe}\" /tmp/parts.mdb")
            {
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true,
            };
            using (var run = Process.Start(start))
            {
                // Its exit code is Mono's: a finalizer of an OLE DB object throws at the end.
                Lines = run.StandardOutput.ReadToEnd().Split('\n');
                run.StandardError.ReadToEnd();
                run.WaitForExit();
            }
        }

        public string this[string step] => Lines.Single(l => l.StartsWith(step + ": "));
    }

    public class JetDbTests : IClassFixture<NativeSideRun>
    {
        readonly NativeSideRun run;

        public JetDbTests(NativeSideRun run) { this.run = run; }

        [Fact]
        public void FactoryMakesConnectionCommandAndParameterThroughOleDb()
        {
            Assert.Equal("connection: NotImplementedException in OleDbConnection Void .ctor(System.String): OleDb is not implemented.", run["connection"]);
            // The connection was not made, so the command is made without one.
            Assert.Contains("in OleDbCommand Void .ctor(System.String)", run["command"]);
            Assert.Contains("in OleDbParameter Void .ctor(System.String, System.Data.OleDb.OleDbType)", run["parameter"]);
            Assert.Equal("command text: ok", run["command text"]);
            Assert.Contains("in OleDbCommand System.Data.OleDb.OleDbParameterCollection get_Parameters()", run["parameters"]);
            Assert.Contains("in OleDbCommand System.Data.OleDb.OleDbDataReader ExecuteReader()", run["execute"]);
        }

        [Fact]
        public void EmptyStringsGiveBareObjectsAndAForeignConnectionIsRefused()
        {
            Assert.Contains("in OleDbConnection Void .ctor():", run["connection without string"]);
            Assert.Equal("bare command: ok", run["bare command"]);
            // An unnamed parameter is made without its name and type; its value is the OLE DB parameter's.
            Assert.Equal("unnamed parameter: ok", run["unnamed parameter"]);
            Assert.Contains("in OleDbParameter System.Object get_Value()", run["its value"]);
            Assert.StartsWith("command of another connection: InvalidCastException in COleDbCommand", run["command of another connection"]);
        }
    }
}
