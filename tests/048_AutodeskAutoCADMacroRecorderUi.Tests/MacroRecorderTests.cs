using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using CadHostTests;
using Xunit;

namespace MacroRecorderUi.Tests
{
    /// <summary>
    /// The action recorder's commands (part 048) run through the CadHost runner with the recorder module's
    /// stand-in (AcMr) and part 035's layer commands, on part 035's layers.dwg.txt (layer Doors holds line
    /// 22). Each test has its own ACTRECPATH folder.
    /// </summary>
    public class MacroRecorderTests : IDisposable
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        readonly string folder = Path.Combine(Path.GetTempPath(), "actions-" + Guid.NewGuid());

        public MacroRecorderTests()
        {
            Directory.CreateDirectory(folder);
        }

        public void Dispose()
        {
            Directory.Delete(folder, true);
        }

        /// <summary>Runs the host on the drawing (with ACTRECPATH set to the test's folder and the extra records).</summary>
        (int code, string output, string drawing) Run(string input, string extraRecords, params string[] calls)
        {
            string drawing = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dwg.txt");
            File.WriteAllText(drawing, "SYSVAR ACTRECPATH " + folder + "\n" + extraRecords + File.ReadAllText(Path.Combine(Dir, "layers.dwg.txt")));
            try
            {
                var plugins = new[] { "AcMr.dll", "SeldaNor.dll", "Autodesk.AutoCAD.LayerTools.dll" }.Select(p => Path.Combine(Dir, p));
                var run = HostRun.Run(new[] { "--drawing", drawing }.Concat(plugins).Concat(calls).ToArray(), input, true);
                return (run.code, run.output, run.drawing);
            }
            finally
            {
                File.Delete(drawing);
            }
        }

        XElement Macro(string name) => XDocument.Load(Path.Combine(folder, name + ".actmx")).Root;

        static string Nodes(XElement macro) => string.Join(" ", macro.Elements().Select(e => e.Name == "Command" ? (string)e.Attribute("Name") + ((bool)e.Attribute("Paused") ? "(paused)" : "") : e.Value));

        /// <summary>Writes a macro file by hand, as the recorder keeps it.</summary>
        void MakeMacro(string name, params string[] nodes)
        {
            new XElement("Macro", new XAttribute("Name", name), nodes.Select(n => n.StartsWith("!")
                ? new XElement("UserMessage", n.Substring(1))
                : new XElement("Command", new XAttribute("Name", n.TrimEnd('?')), new XAttribute("Paused", n.EndsWith("?")))))
                .Save(Path.Combine(folder, name + ".actmx"));
        }

        [Fact]
        public void ActrecordTwoCommandsAndActstopSaveTheMacroInTheFolder()
        {
            // ACTUI 2: no name asked for, so ACTSTOP saves under the macro's own name without its dialog.
            var run = Run("", "SYSVAR ACTUI 2\n", "ACTRECORD", "LAYTHW", "LAYON", "ACTSTOP");

            Assert.True(run.code == 0, run.output);
            Assert.Equal(new[] { "ActMacro001.actmx" }, Directory.GetFiles(folder).Select(Path.GetFileName).ToArray());
            Assert.Equal("LAYTHW LAYON", Nodes(Macro("ActMacro001")));
        }

        [Fact]
        public void DashActstopNamesTheMacroAndRefusesABadName()
        {
            // "Doors Off" has a space and LAYON is a command: both are refused and the name asked again.
            var run = Run("Doors Off\nLAYON\nDoorsOff\nDescription\nTurns doors off\nExit\n", "", "ACTRECORD", "LAYON", "-ACTSTOP");

            Assert.True(run.code == 0, run.output);
            Assert.Contains("The action macro name is not valid", run.output);
            Assert.Contains("The action macro name is the name of a command.", run.output);
            Assert.Equal("Turns doors off", (string)Macro("DoorsOff").Attribute("Description"));
            Assert.Equal("LAYON", Nodes(Macro("DoorsOff")));
        }

        [Fact]
        public void ActrecordIsRefusedWithoutTheFolder()
        {
            Directory.Delete(folder);
            var run = Run("", "", "ACTRECORD", "LAYON", "-ACTSTOP");
            Directory.CreateDirectory(folder);

            Assert.Contains("cannot be reached (ACTRECPATH)", run.output);
            Assert.Contains("-ACTSTOP works only while an action macro is recorded.", run.output);
        }

        [Fact]
        public void UserMessageAndUserInputGoIntoTheMacro()
        {
            // ACTUSERINPUT typed at LAYOFF's prompt marks LAYOFF to pause; at the command line it is refused.
            var run = Run("'ACTUSERINPUT\n22\n\nCheck the doors.\nDoorsOff\nExit\n", "", "ACTRECORD", "ACTUSERINPUT", "LAYOFF", "-ACTUSERMESSAGE", "-ACTSTOP");

            Assert.True(run.code == 0, run.output);
            Assert.Contains("works only at a prompt of another command", run.output);
            Assert.Contains("Playback will pause here for user input.", run.output);
            Assert.Equal("LAYOFF(paused) Check the doors.", Nodes(Macro("DoorsOff")));
        }

        [Fact]
        public void TheRibbonsPlayItemPlaysTheLatestMacroBack()
        {
            MakeMacro("DoorsOff", "LAYOFF?", "!Check the doors.");
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\CadHost\Applications\AcMr\MRU"))
                key.SetValue("MRU0001", "DoorsOff");
            var run = Run("2 Click\n22\n\n\n", "", "--ribbon", Path.Combine(Dir, "recorder.ribbon.txt"), "RIBBON");

            Assert.True(run.code == 0, run.output);
            Assert.Contains("Command: DoorsOff", run.output);
            Assert.Contains("Pause for user input:", run.output);
            Assert.Contains("Layer \"Doors\" has been turned off.", run.output);
            Assert.Contains("Check the doors.", run.output);
            Assert.Matches("(?m)^LAYER \\w+ Doors\\b.*\\bOFF\\b", run.drawing);
        }
    }
}
