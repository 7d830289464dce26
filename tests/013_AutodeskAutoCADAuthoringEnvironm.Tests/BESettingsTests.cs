using System;
using System.Reflection;
using System.Windows.Forms;
using Autodesk.AutoCAD.AuthoringEnvironment;
using CadHostTests;
using Xunit;

namespace AuthoringEnvironment.Tests
{
    /// <summary>
    /// BESETTINGS's window is WPF, which Mono lacks: its reads and writes of the host's system variables
    /// (the helpers that its LoadSettings and SaveSettings call) run in the host while a dialog of the plug-in is open.
    /// </summary>
    public class BESettingsTests
    {
        static object Call(string method, params object[] args) => typeof(BESettingsWindow)
            .GetMethod(method, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);

        [Fact]
        public void ReadsAndWritesTheBlockEditorVariables()
        {
            string read = null;
            var run = HostRun.Run(new[] { LookupTableTests.Plugin, LookupTableTests.Block, "(btable)" }, "", false, f =>
            {
                string before = Call("GetSysVarSafe", "BPARAMETERCOLOR", null) + " " + Call("GetSysVarSafe", "BPARAMETERSIZE", null);
                Call("SetSysVarSafe", "BPARAMETERCOLOR", "5");
                Call("SetSysVarSafe", "BPARAMETERSIZE", (short)20);
                Call("SetSysVarSafe", "BACTIONBARMODE", (short)0);
                // Text that is no size is dropped, as the window ignores a failed write.
                Call("SetSysVarSafe", "BGRIPOBJSIZE", "big");
                read = before + " / " + Call("GetSysVarSafe", "BPARAMETERCOLOR", null) + " " + Call("GetSysVarSafe", "BPARAMETERSIZE", null)
                    + " " + Call("GetSysVarSafe", "BACTIONBARMODE", null) + " " + Call("GetSysVarSafe", "BGRIPOBJSIZE", null);
                f.Close();
            });
            Assert.Equal(0, run.unused);
            Assert.Equal("170 12 / 5 20 0 8", read);
        }
    }
}
