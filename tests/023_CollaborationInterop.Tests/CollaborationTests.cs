/*
 * Exercises the collaboration plug-ins through the CadHost runner against a drive folder that each
 * test builds for itself. One test runs a drawing job in this process through HostRun.Run and
 * answers its dialog. The others start CadHost.exe under Mono with a list of commands and read the
 * JSON answers of the "js:" calls from its standard output. Drive lays out the folders, drawings,
 * related data and a lock file. Id encodes a drive-relative path as the id the callbacks take, and
 * Answers and Value unpack a call's reply and its JSON-encoded retValue. HostProxy, loaded as a
 * further plug-in, supplies reference files and writes the related-data event to the command line.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using CadHostTests;
using CollaborationInterop;
using Newtonsoft.Json.Linq;
using Xunit;

namespace CollaborationInterop.Tests
{
    /// <summary>
    /// Parts 023 and 028 through the CadHost runner, on a drive folder made for each test (account Acme,
    /// projects Tower and Bridge; site.dwg locked by bob). The drawing job runs in this process (its
    /// dialog is answered here); the web callbacks run the host as a program, as the README does.
    /// </summary>
    public class CollaborationTests
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>
        /// These plug-in paths come first among the arguments in both the in-process run and the
        /// program runs.
        /// </summary>
        static readonly string[] Plugins = { Path.Combine(Dir, "CollaborationInterop.dll"), Path.Combine(Dir, "CollaborationJavaScript.dll") };

        static string Drive()
        {
            // A fresh GUID folder keeps tests from seeing each other's locks and files.
            string drive = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "Docs");
            string plans = Path.Combine(drive, "Acme", "Tower", "Plans");
            // The "Related data" folder sits beside plan.dwg, so HostProxy counts survey.pdf among
            // plan.dwg's reference files.
            Directory.CreateDirectory(Path.Combine(plans, "plan", "Related data"));
            Directory.CreateDirectory(Path.Combine(drive, "Acme", "Bridge"));
            Directory.CreateDirectory(Path.Combine(drive, ".connector"));
            File.WriteAllText(Path.Combine(plans, "plan.dwg"), "; CadHost drawing\nLAYER 20 Walls\n");
            File.WriteAllText(Path.Combine(plans, "site.dwg"), "; CadHost drawing\n");
            File.WriteAllText(Path.Combine(plans, "plan", "Related data", "survey.pdf"), "%PDF-1.4\n");
            // One tab-separated lock entry (drive-relative path, owner, time) marks site.dwg as
            // locked by a user other than the one the tests run as.
            File.WriteAllText(Path.Combine(drive, ".connector", "locks"), "Acme\\Tower\\Plans\\site.dwg\tbob\t2026-12-01T09:30:00Z\n");
            return drive;
        }

        /// <summary>
        /// Drive-relative path to UTF-8 to Base64 with a prefix: for example, "ab" gives
        /// "dc-urn:YWI=".
        /// </summary>
        static string Id(string relativePath) => "dc-urn:" + Convert.ToBase64String(Encoding.UTF8.GetBytes(relativePath));

        /// <summary>
        /// Escapes inner quotes, so a JSON argument such as {"id":"x"} reaches the host as one
        /// argument.
        /// </summary>
        static string Quote(string arg) => "\"" + arg.Replace("\"", "\\\"") + "\"";

        /// <summary>Runs the host as a program on the drive folder; the answers of its "js:" calls, in order.</summary>
        static List<JObject> RunProgram(string drive, params string[] calls)
        {
            // Every argument is quoted, including the executable's path.
            var start = new ProcessStartInfo("mono", string.Join(" ", new[] { Path.Combine(Dir, "CadHost.exe") }.Concat(Plugins).Concat(calls).Select(Quote)))
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardInput = true,
                WorkingDirectory = Dir,
            };
            // The drive folder and the user come to the host through these variables.
            start.EnvironmentVariables["DESKTOP_CONNECTOR_DRIVE"] = drive;
            start.EnvironmentVariables["DESKTOP_CONNECTOR_USER"] = "alice";
            using (Process host = Process.Start(start))
            {
                // Closing input at once leaves the host nothing to read beyond its arguments.
                host.StandardInput.Close();
                // The output is read to the end before WaitForExit, so a full pipe cannot stall
                // the host.
                string output = host.StandardOutput.ReadToEnd();
                Assert.True(host.WaitForExit(60000));
                return Answers(output, "js:");
            }
        }

        /// <summary>The answers of the calls that begin so, in order (each after the messages that the call wrote).</summary>
        static List<JObject> Answers(string output, string call) =>
            output.Split(new[] { "Command: " }, StringSplitOptions.None).Where(c => c.StartsWith(call)).Select(c => JObject.Parse(c.Substring(c.IndexOf('{', c.IndexOf('\n'))))).ToList();

        /// <summary>
        /// retValue is itself a JSON string, so it is parsed a second time.
        /// </summary>
        static JToken Value(JObject answer) => JToken.Parse((string)answer["retValue"]);

        [Fact]
        public void DrawingsFromTheDriveAreLockedAndUnlockedAndAReadOnlyOneIsShownWhenLockedByAnother()
        {
            string drive = Drive();
            string plans = Path.Combine(drive, "Acme", "Tower", "Plans");
            string plan = Path.Combine(plans, "plan.dwg"), site = Path.Combine(plans, "site.dwg");
            string planStatus = "js:listItemsLockStatus {\"ids\":[\"" + Id("Acme\\Tower\\Plans\\plan.dwg") + "\"]}";
            string dialog = null;
            // The job runs in this process, so the variables are set here instead of on a
            // ProcessStartInfo.
            Environment.SetEnvironmentVariable("DESKTOP_CONNECTOR_DRIVE", drive);
            Environment.SetEnvironmentVariable("DESKTOP_CONNECTOR_USER", "alice");
            // Opens the locked site.dwg, which raises the dialog, and tries to save it. It then
            // opens plan.dwg and queries its lock status both while the drawing is open and after
            // it is closed.
            var run = HostRun.Run(Plugins.Concat(new[] { typeof(HostProxy).Assembly.Location, "js:acLogin {}",
                    "js:openDrawing {\"fileName\":\"" + site + "\"}", "QSAVE", "CLOSE",
                    "js:openDrawing {\"fileName\":\"" + plan + "\"}", planStatus, "QSAVE", "CLOSE", planStatus }).ToArray(), "", false,
                form =>
                {
                    // Records the dialog's title and label texts, then presses the button named
                    // button1.
                    dialog = form.Text + ": " + string.Join(" ", form.Controls.OfType<Label>().Select(l => l.Text));
                    form.Controls.OfType<Button>().Single(b => b.Name == "button1").PerformClick();
                });

            Assert.Equal(0, run.code);
            Assert.Contains("It's locked by bob to edit", dialog);
            Assert.Contains("site.dwg is read-only: it can't be saved to its file.", run.output);
            // HostProxy lowercases the opened file's path, and the host reports it with
            // backslashes; the related file appears as its full path.
            Assert.Contains("[related data of " + plan.Replace('/', '\\').ToLowerInvariant() + ": " + Path.Combine(plans, "plan", "Related data", "survey.pdf").ToLowerInvariant() + "]", run.output);
            var statuses = Answers(run.output, "js:listItemsLockStatus").Select(a => Value(a)[0]).ToList();
            // While plan.dwg is open it is locked by the current user; after CLOSE it is no longer
            // locked.
            Assert.Equal("LockedByMe", (string)statuses[0]["State"]);
            Assert.Equal("alice", (string)statuses[0]["LockOwner"]);
            Assert.Equal("NotLocked", (string)statuses[1]["State"]);
            // Opening site.dwg read-only leaves the other user's lock entry unchanged.
            Assert.Equal("Acme\\Tower\\Plans\\site.dwg\tbob\t2026-12-01T09:30:00Z", File.ReadAllText(Path.Combine(drive, ".connector", "locks")).Trim());
        }

        [Fact]
        public void TheWebCallbacksListTheDriveOpenADrawingAndAnswerABadArgumentWithTheErrorForm()
        {
            string drive = Drive();
            string plan = Path.Combine(drive, "Acme", "Tower", "Plans", "plan.dwg");
            // Skip(1) drops the sign-in answer, so answers[0] is listAccounts and answers[13] is
            // the thumbnail of the missing .bak.
            var answers = RunProgram(drive,
                "js:acLogin {}", // the home page's sign-in: a drawing of the drive opens only for a user signed in
                "js:listAccounts {}",
                "js:listProjectsByAccount {\"id\":\"" + Id("Acme") + "\"}",
                "js:listTopFoldersByProject {\"id\":\"" + Id("Acme\\Tower") + "\"}",
                "js:listFolderContents {\"id\":\"" + Id("Acme\\Tower\\Plans") + "\"}",
                "js:listItemsLockStatus {\"ids\":[\"" + Id("Acme\\Tower\\Plans\\site.dwg") + "\"]}",
                "js:getItemProperty {\"workspacePath\":\"" + plan + "\",\"propertyId\":\"ForgeProjectId\"}",
                "js:openDrawing {\"fileName\":\"" + plan + "\"}",
                "js:getHelpBaseUrl {}",
                "js:waypointReached {\"name\":\"HomePageShown\",\"attributes\":{\"tab\":\"Recent\"}}",
                "js:listProjectsByAccount {\"id\":\"" + Id("Acme\\Tower") + "\"}",
                "js:listFolderContents {\"id\":",
                "js:waypointReached {\"attributes\":{}}",
                "js:getItemThumbnail {\"workspacePath\":\"" + plan + "\"}",
                "js:getItemThumbnail {\"workspacePath\":\"" + plan + ".bak\"}").Skip(1).ToList();

            Assert.Equal(new[] { "Acme" }, Value(answers[0]).Select(i => (string)i["Name"]));
            // Projects come back in name order, although Bridge was created after Tower.
            Assert.Equal(new[] { "Bridge", "Tower" }, Value(answers[1]).Select(i => (string)i["Name"]));
            Assert.Equal(new[] { "Plans" }, Value(answers[2]).Select(i => (string)i["Name"]));
            // Files come before the subfolder, and each item carries its lock status.
            Assert.Equal(new[] { "plan.dwg", "site.dwg", "plan" }, Value(answers[3]).Select(i => (string)i["Name"]));
            Assert.Equal("LockedBySomeoneElse", (string)Value(answers[3])[1]["LockStatus"]["State"]);
            Assert.Equal("bob", (string)Value(answers[4])[0]["LockOwner"]);
            // The project property for plan.dwg is the project name with "b." in front.
            Assert.Equal("b.Tower", (string)Value(answers[5])["Value"]);
            Assert.Equal(0, (int)answers[6]["retCode"]);
            Assert.Equal("https://help.example/view/", (string)Value(answers[7])["url"]);
            Assert.Equal(0, (int)answers[8]["retCode"]);
            // An account id that names a project, and the truncated JSON of the next call, both
            // get 2002; a waypoint without a name gets 2001.
            Assert.Equal(2002, (int)answers[9]["retCode"]);
            Assert.Equal("Parameter Error: id is not about an account.", (string)answers[9]["retErrorString"]);
            Assert.Equal(2002, (int)answers[10]["retCode"]);
            Assert.Equal(2001, (int)answers[11]["retCode"]);
            Assert.Equal("Waypoint name is missing", (string)answers[11]["retErrorString"]);
            // A drawing that exists gets a PNG data URL; a missing file gets an empty string.
            Assert.StartsWith("data:image/png;base64,iVBORw0KGgo", (string)Value(answers[12]));
            Assert.Equal("", (string)Value(answers[13]));
        }

        [Fact]
        public void TheTemplateListIsReadWithoutMissingFilesAndTheLastTemplateMovesToItsFront()
        {
            string drive = Drive();
            string t1 = Path.Combine(drive, "t1.dwt"), t3 = Path.Combine(drive, "t3.dwt"), gone = Path.Combine(drive, "gone.dwt");
            File.WriteAllText(t1, "; CadHost drawing\n");
            File.WriteAllText(t3, "; CadHost drawing\n");
            // The last template is t3; the MRU holds t1 and a file that was never created.
            using (var general = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\CadHost\Profile\General"))
            {
                general.SetValue("NewTabPageLastTemplate", t3);
                using (var mru = general.CreateSubKey("TemplateMRU"))
                {
                    mru.SetValue("Template1", t1);
                    mru.SetValue("Template2", gone);
                }
            }
            var answers = RunProgram(drive, "js:getMRUTemplates {}", "js:updateMRUTemplates {}", "js:getMRUTemplates {}");

            // The missing template is left out of the list.
            Assert.Equal(new[] { t1 }, Value(answers[0]).Select(t => (string)t["fullPath"]));
            Assert.Equal("Template has been added to MRU List", (string)answers[1]["retValue"]);
            // After the update, t3 moves to the front: t3, t1.
            Assert.Equal(new[] { t3, t1 }, Value(answers[2]).Select(t => (string)t["fullPath"]));
            // In the registry, the entries become t3, t1, gone, so the missing file shifts to
            // Template3 rather than being removed.
            using (var mru = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\CadHost\Profile\General\TemplateMRU"))
                Assert.Equal(gone, mru.GetValue("Template3"));
        }

        [Fact]
        public void WithoutTheConnectorRunningTheCallbacksAnswerItsError()
        {
            // The folder is never created, so the callbacks answer 1004; its error string is JSON
            // with a Text field.
            var answers = RunProgram(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()), "js:listAccounts {}");

            Assert.Equal(1004, (int)answers[0]["retCode"]);
            Assert.Equal("The cloud-drive connector is not running. Start it and try again.", (string)JObject.Parse((string)answers[0]["retErrorString"])["Text"]);
        }
    }

    /// <summary>
    /// The host's side of the collaboration plug-in (loaded beside it as a plug-in): its proxy names each
    /// drawing's reference files (those in the folders beside the drawing), and the related data that the
    /// plug-in reports is written to the command line.
    /// </summary>
    public class HostProxy : AppHomeInterop.Proxy, IExtensionApplication
    {
        /// <summary>
        /// Returns every file in every subfolder beside the drawing, recursively; drawings in the
        /// same folder get the same list.
        /// </summary>
        public override List<string> GetReferenceFiles(Database db) =>
            Directory.GetDirectories(Path.GetDirectoryName(db.Filename)).SelectMany(d => Directory.GetFiles(d, "*", SearchOption.AllDirectories)).ToList();

        public void Initialize()
        {
            // Registers this object as the proxy that the plug-in calls.
            CollaborationUtils.Proxy.Instance = this;
            // Writes the "[related data of …]" line that the in-process test looks for, with the
            // opened path lowercased and the related files joined by commas.
            EventNotifier.Instance.CloudFileOpen += (s, e) => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                .WriteMessage("\n[related data of " + e.FilePath.ToLowerInvariant() + ": " + string.Join(", ", e.RelatedFiles) + "]\n");
        }

        public void Terminate()
        {
        }
    }
}
