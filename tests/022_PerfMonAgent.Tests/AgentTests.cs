/*
 * Drives the performance-monitor agent through its command line in two ways: some tests call the
 * parser and dispatcher in this process through Agent, and others start the built program under
 * Mono through Setup.Run. The tests then check what the run leaves behind: registry keys, logger
 * session files under the temp folder, result and zip files, and report folders under the intake's
 * data folder. The constructor calls Setup.Init, so the folders, tool links and intake process
 * exist before any test runs. Monitor rebuilds what /start hands to the monitor, runs /monitor on
 * a window-answering thread, and stops it from a second process after a pause. The report tests
 * differ only in the product data they pass and in how they answer the browser form.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using Microsoft.Win32;
using PerfMonAgent.Command;
using PerfMonAgent.DataContract;
using PerfMonAgent.Utility;
using Xunit;

namespace PerfMonAgent.Tests
{
    public class AgentTests
    {
        /// <summary>
        /// Registry key of an event publisher; the analyze-only test deletes it first, so finding
        /// it afterwards shows that /start registered it.
        /// </summary>
        const string Publisher = @"SOFTWARE\Microsoft\Windows\CurrentVersion\WINEVT\Publishers\{7a787fa2-d448-4bd1-8958-4c5be9f8c6bb}";

        public AgentTests()
        {
            // Init returns at once when the intake process is already running, so only the first
            // test's constructor does the setup.
            Setup.Init();
        }

        /// <summary>Parses and dispatches as Main does.</summary>
        static int Agent(params string[] args)
        {
            var parser = new CommandLineParser();
            // Both this helper and the parse test put a program name in front of the switches
            // before parsing.
            bool parsed = parser.Parse(new[] { "AcPerfMonAgent.exe" }.Concat(args).ToArray());
            // A failed parse is dispatched as kUsage with no options, so a bad switch also ends in
            // the usage box.
            return parsed ? CommandDispatcher.DispatchCommand(parser.Action, parser.Options) : CommandDispatcher.DispatchCommand(CommandAction.kUsage, null);
        }

        /// <summary>
        /// Empty arguments show the usage and exit with 0; an unknown switch shows the same text
        /// but exits with 1.
        /// </summary>
        [Theory]
        [InlineData("", 0)]
        [InlineData("/bogus", 1)]
        public void Usage_ShowsTheSwitches(string args, int exitCode)
        {
            var messages = new List<string>();
            // RemoveEmptyEntries turns "" into an empty array rather than one empty argument; the
            // null answer is never called because usage opens no browser form.
            Setup.RunWithWindows(() => Agent(args.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)), null, messages);
            // Assert.Single requires exactly one message box.
            Assert.Contains(LocalResources.ToolDescription, Assert.Single(messages));
            Assert.Contains("/pid=<pid>   the process to trace (/start) or to stop tracing (/stop)", messages[0]);
            // The exit code is the program's own: its usage box is answered with Enter.
            var program = Task.Run(() => Setup.Run(args));
            // The program runs in a process of its own, so RunWithWindows cannot close its box;
            // Enter is sent through X every 500 ms until the program exits.
            while (!program.Wait(500))
            {
                Setup.PressEnter();
            }
            Assert.Equal(exitCode, program.Result);
        }

        [Theory]
        [InlineData("/start /pid=abc")]
        [InlineData("/start /stop")]
        public void Parse_RefusesABadPidOrASecondAction(string args)
        {
            var parser = new CommandLineParser();
            // "x" stands in the program-name slot; "/start /stop" names two actions in one call.
            Assert.False(parser.Parse(("x " + args).Split(' ')));
        }

        [Fact]
        public void Start_AnalyzeOnly_RegistersTracesAndTheMonitorWritesTheAnalysis()
        {
            // The false argument keeps the delete from throwing when the key is absent.
            Registry.LocalMachine.DeleteSubKeyTree(Publisher, false);
            string result = Path.Combine(Setup.Work, "result.xml");
            File.WriteAllText(Path.Combine(Setup.Work, "_acperf_res.tmp"), "");
            using (var traced = Setup.StartTraced())
            {
                // Run sets TMPDIR to Setup.Temp, so the program's session files are written under
                // that folder.
                Setup.Run("/start /analyzeonly /donotsend /pid=" + traced.Id + " /result=" + result);
                string sessions = Path.Combine(Setup.Temp, "xperf-sessions");
                // The key's default value holds the provider name.
                Assert.Equal("Autodesk-AutoCAD", Registry.LocalMachine.OpenSubKey(Publisher).GetValue(""));
                Assert.True(File.Exists(Path.Combine(sessions, "AcPerfMonAcad")));
                Assert.True(File.Exists(Path.Combine(sessions, "NT%20Kernel%20Logger")));
                // The monitor has started when it has read (and deleted) the config that start left.
                Setup.WaitFor(() => !Directory.EnumerateFiles(Setup.Temp).Any(file => File.ReadAllText(file).StartsWith("<Config")));
                // It opens the traced process next (a process that is gone by then stops it with an
                // exception), and nothing outside shows when it has: give it time under load.
                Thread.Sleep(3000);
                // Ending the traced process ends the monitor; the wait below allows up to 300
                // polls of 100 ms (30 s) for the result file and for the session files to
                // disappear.
                traced.Kill();
                traced.WaitForExit();
                Setup.WaitFor(() => File.Exists(result) && !Directory.EnumerateFiles(sessions).Any());
            }
            // Mono has no Windows event tracing to read the trace with: the analysis holds no file and no time.
            Setup.WaitFor(() => { try { XDocument.Load(result); return true; } catch (Exception) { return false; } });
            var analysis = XDocument.Load(result).Root;
            Assert.Equal("PerfAnalyzerResults", analysis.Name.LocalName);
            // With no trace events read, the totals come out as "0" and "0.0".
            Assert.Equal("0", analysis.Element("TotalTime").Value);
            Assert.Equal("0.0", analysis.Element("FileIOTime").Value);
        }

        [Fact]
        public void Start_WithoutUser_IsRefused()
        {
            using (var traced = Setup.StartTraced())
            {
                // Without /userid, /start returns kNoConfig.
                Assert.Equal((int)ReturnCode.kNoConfig, Setup.Run("/start /pid=" + traced.Id));
                traced.Kill();
            }
            string sessions = Path.Combine(Setup.Temp, "xperf-sessions");
            // The session folder may not exist at all; when it does, it must be empty.
            Assert.False(Directory.Exists(sessions) && Directory.EnumerateFiles(sessions).Any());
        }

        [Fact]
        public void Stop_FromAnotherProcess_EndsTheMonitorThatStartStarted()
        {
            string kept = Path.Combine(Setup.Work, "kept.etl");
            using (var traced = Setup.StartTraced())
            {
                // /file gives the merged trace's name; the monitor writes it to that name with
                // ".zip" added, for example kept.etl becomes kept.etl.zip.
                Setup.Run("/start /userid=jane /donotsend /pid=" + traced.Id + " /file=" + kept);
                // /stop runs in a separate process from the one that ran /start and must exit with
                // 0.
                Assert.Equal(0, Setup.Run("/stop /pid=" + traced.Id));
                // The monitor stops the loggers, zips the merged trace beside the given name and deletes it.
                Setup.WaitFor(() => File.Exists(kept + ".zip") && !File.Exists(kept));
                traced.Kill();
            }
            Assert.False(Directory.EnumerateFiles(Path.Combine(Setup.Temp, "xperf-sessions")).Any());
            using (var archive = ZipFile.OpenRead(kept + ".zip"))
            {
                // The entry inside the archive is named Report.etl, whatever name /file gave.
                Assert.NotNull(archive.GetEntry("Report.etl"));
            }
        }

        [Fact]
        public void Monitor_TracedProcessAlreadyGoneEndsWithOne()
        {
            // Captures the id of a process that has already exited, so the monitor starts with
            // nothing to open.
            int pid;
            using (var traced = Setup.StartTraced())
            {
                pid = traced.Id;
                traced.Kill();
                traced.WaitForExit();
            }
            string file = Path.Combine(Setup.Work, "gone.xml");
            using (var stream = File.Create(file))
            {
                // Writes the config directly, in the place of the one that /start would leave.
                Config.WriteToStream(stream, new Config { UserId = "jane", ProcessId = pid, LoggerSettings = new XPerfSettings() });
            }

            // The monitor exits with 1 and still deletes its config file.
            Assert.Equal(1, Agent("/monitor", "/config=" + file));
            Assert.False(File.Exists(file));
        }

        /// <summary>
        /// What /start leaves for the monitor (loggers from the intake service, started; the config file), then
        /// the monitor, which /stop stops from a process of its own (the program run under Mono) while it waits.
        /// </summary>
        static int Monitor(string upi, Action<BrowserForm> answer, List<string> messages, out string zip)
        {
            using (var traced = Setup.StartTraced())
            {
                // The logger settings come from the intake host, which Init pointed the settings
                // at.
                Assert.Equal(ReturnCode.kOk, Config.GetXPerfSettingsFromHost(out XPerfSettings settings));
                foreach (var setting in settings.Settings)
                {
                    setting.LogFileName = Path.GetTempFileName();
                    // Each logger is started with its placeholder replaced by its own name and its
                    // own temp file appended with -f.
                    Assert.True(XPerf.ExecuteXperfWithArgs(setting.Arg.Replace("$(ThisLoggerName)", setting.Name) + " -f \"" + setting.LogFileName + "\""));
                }
                var config = new Config { UserId = "jane", ProcessId = traced.Id, Authentication = "token-1", UPIData = upi, LoggerSettings = settings };
                // Chained assignment: for example, Work/merged.etl becomes the merged name and zip
                // becomes Work/merged.etl.zip.
                config.MergedLogFileName = zip = Path.Combine(Setup.Work, "merged.etl");
                zip += ".zip";
                // Removes the zip left by an earlier test, so a later File.Exists(zip) check
                // reflects this run.
                File.Delete(zip);
                string file = Path.Combine(Setup.Work, "config.xml");
                using (var stream = File.Create(file))
                {
                    Config.WriteToStream(stream, config);
                }
                string symbols = Path.Combine(Path.GetTempPath(), "_acperf_Symbols.NGEN");
                Directory.CreateDirectory(symbols);
                // A fixed seed gives the same 150000 bytes on every run; the report test checks
                // this length inside the payload.
                var bytes = new byte[150000];
                new Random(22).NextBytes(bytes);
                File.WriteAllBytes(Path.Combine(symbols, "acad.pdb"), bytes);
                // After a 2 s head start for the monitor, /stop runs with this process's temp
                // folder rather than Temp, because the monitor runs in this process; the session
                // check below likewise looks under Setup.Sessions.
                var stop = Task.Run(() =>
                {
                    Thread.Sleep(2000);
                    return Setup.Run("/stop /pid=" + traced.Id, Path.GetTempPath());
                });
                // Blocks until the stop arrives; each browser form is passed to answer, and
                // message texts go to messages.
                int code = Setup.RunWithWindows(() => Agent("/monitor", "/config=" + file), answer, messages);
                // stop.Result waits for the stop process, which must exit with 0.
                Assert.Equal(0, stop.Result);
                traced.Kill();
                Assert.False(File.Exists(file));
                Assert.False(Directory.EnumerateFiles(Setup.Sessions).Any());
                return code;
            }
        }

        static string[] Reports()
        {
            string reports = Path.Combine(Setup.Data, "reports");
            // Returns an empty array before the intake has made the folder; callers use Except to
            // find the one new report.
            return Directory.Exists(reports) ? Directory.GetDirectories(reports) : new string[0];
        }

        [Fact]
        public void Stop_ReportIsSubmittedInPartsFromTheForm()
        {
            var before = Reports();
            var messages = new List<string>();
            Assert.Equal(0, Monitor("ACAD;2027;M1;B42", form =>
            {
                // The form's scripting object is used the way the page's script would use it.
                var script = (ScriptInterface)form.Browser.ObjectForScripting;
                Assert.Equal("jane", script.UserId());
                script.UrsaPlusClient("");
                script.Close();
            }, messages, out string zip));
            // A submitted report produces exactly one message box, the submitted text.
            Assert.Equal(new[] { LocalResources.ReportSubmitted }, messages);
            string report = Assert.Single(Reports().Except(before));
            // The product data "ACAD;2027;M1;B42" puts "B42" in the report's build field.
            Assert.Contains("\"build\": \"B42\"", File.ReadAllText(Path.Combine(report, "report.json")));
            using (var archive = ZipFile.OpenRead(Path.Combine(report, "payload.zip")))
            {
                // The symbol file from Monitor travels in the payload at its full 150000 bytes.
                Assert.Equal(150000, archive.GetEntry("acad.pdb").Length);
                using (var reader = new StreamReader(archive.GetEntry("Report.etl").Open()))
                {
                    Assert.Contains("session AcPerfMonAcad", reader.ReadToEnd());
                }
            }
            // The merged zip is kept after the submission.
            Assert.True(File.Exists(zip));
        }

        [Fact]
        public void Stop_CommentsKeepTheirNonAsciiLetters()
        {
            var before = Reports();
            Assert.Equal(0, Monitor("ACAD;2027;M1;B42", form =>
            {
                var script = (ScriptInterface)form.Browser.ObjectForScripting;
                // The description is set on the form's data before submit, so its umlauts must
                // reach report.json unchanged.
                form.formData.Description = "Die Tür klemmt beim Öffnen";
                script.UrsaPlusClient("");
                script.Close();
            }, new List<string>(), out _));
            string report = Assert.Single(Reports().Except(before));
            Assert.Contains("Die Tür klemmt beim Öffnen", File.ReadAllText(Path.Combine(report, "report.json")));
        }

        [Fact]
        public void Stop_IncompleteProductDataIsNotSent()
        {
            var before = Reports();
            var messages = new List<string>();
            // Two fields of product data: the monitor still exits with 0, but it shows an
            // internal-error box and sends nothing.
            Assert.Equal(0, Monitor("ACAD;2027", form =>
            {
                ((ScriptInterface)form.Browser.ObjectForScripting).UrsaPlusClient("");
                form.Close();
            }, messages, out _));
            Assert.Equal(new[] { LocalResources.InternalError }, messages);
            Assert.Empty(Reports().Except(before));
        }

        [Fact]
        public void Stop_CancelInTheFormDropsTheTrace()
        {
            var before = Reports();
            var messages = new List<string>();
            // Cancel ends the form without any message box and without a report.
            Assert.Equal(0, Monitor("ACAD;2027;M1;B42", form => ((ScriptInterface)form.Browser.ObjectForScripting).Cancel(), messages, out string zip));
            Assert.Empty(messages);
            Assert.Empty(Reports().Except(before));
        }

        [Theory]
        [InlineData("AcPerfMonAgent 1.0.0.0 AcPerfMonAgent.msi", false)]
        [InlineData("AcPerfMonAgent 1.1.0.0 AcPerfMonAgent.msi", true)]
        public void Upgrade_OpensTheUpgradePageOnlyForANewerVersion(string plugin, bool newer)
        {
            // Each line of the plug-in list holds a name, a version and an installer.
            File.WriteAllText(Path.Combine(Setup.Data, "Plugins.txt"), plugin + "\n");
            var shown = new List<BrowserForm>();
            // The answer records each browser form and closes it, so the count equals the number
            // of upgrade pages shown: none for the lower version, one for the higher.
            Assert.Equal(0, Setup.RunWithWindows(() => Agent("/upgrade"), form => { shown.Add(form); form.Close(); }, new List<string>()));
            Assert.Equal(newer ? 1 : 0, shown.Count);
        }
    }
}
