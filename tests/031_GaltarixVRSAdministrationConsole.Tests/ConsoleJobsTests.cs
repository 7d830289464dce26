/*
 * Drives the administration console through ConsoleHarness in two ways. In-process tests start
 * Program.Main or VACInvoker on the harness's UI thread and play a script on the main window.
 * Command-line tests launch the console under mono and read its exit code and the log under the
 * temporary settings folder. Sections are checked by clicking their bar buttons and looking at the
 * matching panels, which are found by private field name. Registry values set through
 * SetMachineValue are put back in finally blocks, and message box texts gathered by the harness
 * are asserted by count and content.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DevExpress.XtraBars;
using DevExpress.XtraEditors;
using Galtarix.CondorCentral;
using Galtarix.TrapSettings;
using Galtarix.VRS.Administration.Console;
using Galtarix.VRS.Administration.Console.Licensing;
using Galtarix.VRS.Administration.Console.Tools;
using Xunit;
using static AdministrationConsole.Tests.ConsoleHarness;

namespace AdministrationConsole.Tests
{
    public class ConsoleJobsTests
    {
        /// <summary>
        /// An empty ICondorAll, passed with a TrapSet to AppStartupOptions so that the embedded
        /// start has both settings objects.
        /// </summary>
        class CondorSettings : ICondorAll
        {
        }

        /// <summary>
        /// Requires the bar button to be shown, clicks it, then requires the button to stay down
        /// and its panel to be visible; the names double as assertion messages.
        /// </summary>
        static void Click(AdminDialog dialog, string bar, string panel)
        {
            BarLargeButtonItem item = Get<BarLargeButtonItem>(dialog, bar);
            Assert.Equal(BarItemVisibility.Always, item.Visibility);
            item.PerformClick();
            Assert.True(item.Down, bar);
            Assert.True(Get<Control>(dialog, panel).Visible, panel);
        }

        [Fact]
        public void AdminShowsEachSectionsPanelAndReopensWhereItWasClosed()
        {
            var messages = new List<string>();
            int code = Run(() => Program.Main(new[] { "/admin" }), dialog =>
            {
                // Under /admin the profiles section is hidden, unlike the embedded start, where
                // all nine sections show.
                Assert.Equal(BarItemVisibility.Never, Get<BarLargeButtonItem>(dialog, "barProfiles").Visibility);
                Click(dialog, "barPreferences", "userControlVrsPreferences");
                Click(dialog, "barExceptions", "userControlVrsExceptions");
                Click(dialog, "barAutoProfiling", "userControlAutoProfiling");
                Click(dialog, "barScannerConfiguration", "userControlScannerConfiguration");
                Click(dialog, "barLicensing", "userControlLicensing");
                Click(dialog, "barAbout", "userControlAboutBox");
                // Controls flattens every nested text, so the licence state can be found anywhere
                // in the About panel.
                Assert.Contains("Inactive", Controls(Get<Control>(dialog, "userControlAboutBox")));
                Click(dialog, "barDeviceHealth", "userControlDeviceHealth");
                // Only the selected section's panel stays visible: choosing Device Health hides
                // About.
                Assert.False(Get<Control>(dialog, "userControlAboutBox").Visible);

                // Left 40, top 50 and height 620 are set before Close, so the saved
                // AdminConfig.xml can be checked for those numbers.
                dialog.Bounds = new Rectangle(40, 50, dialog.Width, 620);
                Get<SimpleButton>(dialog, "buttonClose").PerformClick();
            }, messages);
            Assert.Equal(0, code);
            Assert.Empty(messages);
            string config = File.ReadAllText(AdminConfigFile);
            Assert.Contains("<Left>40</Left>", config);
            Assert.Contains("<Height>620</Height>", config);

            // The next start opens at the same place and height, on the section last used.
            code = Run(() => Program.Main(new[] { "/admin" }), dialog =>
            {
                // The second start reads the same file back, so the window's position and height
                // match what the first run left.
                Assert.Equal(new Point(40, 50), dialog.Location);
                Assert.Equal(620, dialog.Height);
                Assert.True(Get<Control>(dialog, "userControlDeviceHealth").Visible);
                dialog.Close();
            }, messages);
            Assert.Equal(0, code);
        }

        [Fact]
        public void EmbeddedWithBothSettingsShowsAllNineSections()
        {
            var messages = new List<string>();
            var options = new AppStartupOptions(new CondorSettings(), new TrapSet(), null, "Blue");
            int code = Run(() => VACInvoker.GetInstance().Run(options), dialog =>
            {
                string[] bars = { "barPreferences", "barExceptions", "barProfiles", "barAutoProfiling", "barLicensing", "barScannerConfiguration", "barRegister", "barDeviceHealth", "barAbout" };
                // Every one of the nine bar buttons must be shown in this start.
                Assert.All(bars, b => Assert.Equal(BarItemVisibility.Always, Get<BarLargeButtonItem>(dialog, b).Visibility));
                // Opened from the scanner application, which counts as running: no scanner changes.
                Assert.False(Get<BarLargeButtonItem>(dialog, "barScannerConfiguration").Enabled);
                // Profiles, absent under /admin, opens its own panel here.
                Click(dialog, "barProfiles", "userControlProfileManager");
                Click(dialog, "barExceptions", "userControlVrsExceptions");
                Click(dialog, "barRegister", "userControlRegistration");
                // The Registration panel reports that no registration exists.
                Assert.Contains("Registered: no", Controls(Get<Control>(dialog, "userControlRegistration")));
                Get<SimpleButton>(dialog, "buttonClose").PerformClick();
            }, messages);
            Assert.Equal(0, code);
            Assert.Empty(messages);
        }

        [Fact]
        public void HelpOpensTheHelpPageOfTheSection()
        {
            string galtarix = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Galtarix";
            // The first of the help page's folders that is not there yet goes again at the end.
            string created = new[] { galtarix, galtarix + "\\Vrs", galtarix + "\\Vrs\\Help" }.FirstOrDefault(d => !Directory.Exists(d));
            string bin = Path.Combine(AppData, "bin");
            string opened = Path.Combine(AppData, "opened.txt");
            string path = Environment.GetEnvironmentVariable("PATH");
            try
            {
                Directory.CreateDirectory(galtarix + "\\Vrs\\Help\\VRS\\en");
                File.WriteAllText(galtarix + "\\Vrs\\Help\\VRS\\en\\Help.html", "<html>Help</html>");
                // The desktop's opener of web pages, replaced by one that notes what it was given.
                Directory.CreateDirectory(bin);
                File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$@\" >> '" + opened + "'\n");
                // The script must be executable, and bin is put first on PATH so it is found ahead
                // of the desktop's opener.
                System.Diagnostics.Process.Start("chmod", "+x " + Path.Combine(bin, "xdg-open")).WaitForExit();
                Environment.SetEnvironmentVariable("PATH", bin + ":" + path);

                var messages = new List<string>();
                int code = Run(() => Program.Main(new[] { "/admin" }), dialog =>
                {
                    // A user's language (the test machine has none): its page is looked up, then English.
                    Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("en-US");
                    Click(dialog, "barLicensing", "userControlLicensing");
                    Get<SimpleButton>(dialog, "buttonHelp").PerformClick();
                    Click(dialog, "barAbout", "userControlAboutBox");
                    Get<SimpleButton>(dialog, "buttonHelp").PerformClick();
                    // The opener runs as a separate process, so the test polls for up to 50 × 200
                    // ms = 10 s until two lines are written.
                    for (int i = 0; i < 50 && (!File.Exists(opened) || File.ReadAllLines(opened).Length < 2); i++) Thread.Sleep(200);
                    dialog.Close();
                }, messages);
                Assert.Equal(0, code);
                Assert.True(messages.Count == 0, string.Join("|", messages));
                string[] pages = File.ReadAllLines(opened);
                Assert.Equal(2, pages.Length);
                Assert.StartsWith("file://", pages[0]);
                // The first line comes from the Licensing section's Help click, the second from
                // About's, in click order; each page ends in its own cs value.
                Assert.EndsWith("/Help.html?cs=25613", pages[0]);
                Assert.EndsWith("/Help.html?cs=25617", pages[1]);
            }
            finally
            {
                // PATH is restored, the en folder removed, and the first folder that was missing
                // before the test is deleted with all it holds, so folders that already existed
                // stay.
                Environment.SetEnvironmentVariable("PATH", path);
                Directory.Delete(galtarix + "\\Vrs\\Help\\VRS\\en", true);
                if (created != null) Directory.Delete(created, true);
            }
        }

        [Fact]
        public void ActivationAndRegistrationAreRefused()
        {
            var messages = new List<string>();
            int code = Run(() => Program.Main(new[] { "/activate" }), dialog =>
            {
                // /activate opens on Licensing with About hidden, and the close button reads Next.
                Assert.True(Get<Control>(dialog, "userControlLicensing").Visible);
                Assert.Equal(BarItemVisibility.Never, Get<BarLargeButtonItem>(dialog, "barAbout").Visibility);
                SimpleButton next = Get<SimpleButton>(dialog, "buttonClose");
                Assert.Equal("&Next>", next.Text);

                // Nothing entered: the first missing entry is named.
                next.PerformClick();
                // The harness appends each closed box's text, so the newest message is the last in
                // the list.
                Assert.Contains("UserNameEmpty", messages.Last());

                UserControlLicensing licensing = Get<UserControlLicensing>(dialog, "userControlLicensing");
                // Every text box is filled with its own name so that no entry is empty.
                foreach (TextBox box in licensing.Controls.OfType<TextBox>()) box.Text = "entry " + box.Name;
                next.PerformClick();
                // With all entries given, the licensing library refuses the activation, and the
                // state stays Inactive.
                Assert.Contains("refused the activation (status 1)", messages.Last());
                Assert.Equal(TheLicenseState.Inactive, licensing.CurrentLicenseState.TheLicenseState);
                Assert.False(dialog.IsDisposed);
                dialog.Close();
            }, messages);
            Assert.Equal(0, code);
            // Two messages in all: the missing entry and the refusal.
            Assert.Equal(2, messages.Count);

            // Registering from the command line is refused with the licensing library's status.
            Assert.Equal(1, RunProcess("/register", "Acme Corp", "R-1234"));
            Assert.Contains("Cannot start the corporate registration window. Status 1, name Acme Corp, code R-1234.", LogText);
        }

        [Fact]
        public void DeactivateAndToggleDemoModeRunSilently()
        {
            // No licence to deactivate: the licensing library's status is the exit code.
            Assert.Equal(3, RunProcess("/deactivate"));
            Assert.Contains("Cannot start the deactivation wizard. Status 3.", LogText);

            // Passing null deletes the demo value for the test; restore puts the earlier value
            // back.
            Action restore = SetMachineValue(@"Software\Galtarix\Condor", Utilities.c_VRSEliteDemo, null);
            try
            {
                // Demo mode is a trial gate: the licensing library refuses it, and the setting stays off.
                Assert.Equal(1, RunProcess("/toggledemomode"));
                Assert.Contains("Unable to toggle demo mode. Status 1.", LogText);
                Assert.False(Utilities.VRSEliteDemoMode);

                // Switching it off needs no permission.
                Utilities.VRSEliteDemoMode = true;
                // The dash form of the switch is accepted as well; with demo mode on, it turns it
                // off and exits with 0.
                Assert.Equal(0, RunProcess("-toggledemomode"));
                Assert.False(Utilities.VRSEliteDemoMode);
            }
            finally
            {
                restore();
            }
        }

        [Fact]
        public void ScannerMakesTheNamedModelTheDefault()
        {
            string install = Path.Combine(AppData, "install");
            Directory.CreateDirectory(install);
            // Two sections, each naming a manufacturer, make up the installation's scanner list.
            File.WriteAllText(Path.Combine(install, "SetScan.ini"), "[Model A]\nManufacturer=Maker A\n\n[Model B]\nManufacturer=Maker B\n");
            // The install-directory value points the console at that folder, and the
            // selected-scanner value is removed first.
            Action restoreInstall = SetMachineValue(@"Software\Galtarix\VirtualRescan", Utilities.c_InstallDir, install);
            Action restoreSelected = SetMachineValue(@"Software\Galtarix\Condor\V1.0\ScannerID", Utilities.c_Selected, null);
            try
            {
                // The lowercase "model b" matches the section Model B, which becomes the scanner
                // ID; the configuration then carries that section's manufacturer.
                Assert.Equal(0, RunProcess("/scanner", "model b"));
                Assert.Equal("Model B", Utilities.GetScannerID());
                using (ScannerConfigUtility utility = new ScannerConfigUtility())
                {
                    ScannerConfig config = utility.Load();
                    Assert.True(config.Configured);
                    Assert.Equal("Maker B", config.ManufacturerSelected);
                }

                // A model the installation does not have is refused, and the default stays.
                Assert.Equal(1, RunProcess("/scanner", "Model X"));
                Assert.Contains("Cannot start the scanner configuration dialog for Model X. Status 1.", LogText);
                Assert.Equal("Model B", Utilities.GetScannerID());
            }
            finally
            {
                restoreSelected();
                restoreInstall();
            }
        }

        [Fact]
        public void ScannerWhileTheWorkerRunsWarnsAndEnds()
        {
            // The worker (part 060) as its client starts it, on a queue that is not there: it tries for ten seconds, then ends.
            string worker = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../060_VrsServer/src/bin/Debug/net48/VrsServer.exe"));
            // Its log goes beside the console's settings folder, not into it (where the console's log is read).
            string log = Directory.CreateDirectory(AppData + ".Worker").FullName;
            // The worker runs beside the console for the whole test and is stopped in the finally
            // block.
            using (Process vrs = Process.Start(new ProcessStartInfo("mono", $"\"{worker}\" 0 /log{log} ipc://none/none") { UseShellExecute = false }))
            {
                try
                {
                    var messages = new List<string>();
                    // The warning comes while the window loads, from the click on its section; a window left open without it is closed.
                    int code = Run(() => Program.Main(new[] { "/scanner" }), dialog =>
                    {
                        // Closing the window when the scanner button is not down lets the run end
                        // even if the warning never came.
                        if (!Get<BarLargeButtonItem>(dialog, "barScannerConfiguration").Down) dialog.Close();
                    }, messages);
                    Assert.Equal(0, code);
                    // Assert.Single requires the warning to be the only message.
                    Assert.Equal("Galtarix VRS SceneApp is running. Please close it before continuing.", Assert.Single(messages));
                }
                finally
                {
                    // The worker is killed only if it still runs; WaitForExit follows either way,
                    // so it has ended before the Process is disposed.
                    if (!vrs.HasExited)
                        vrs.Kill();
                    vrs.WaitForExit();
                }
            }
        }

        [Fact]
        public void Kc10OpensTheCaptureScannerSettings()
        {
            var messages = new List<string>();
            // /kc10 opens on the scanner configuration panel and titles the window Capture Scanner
            // Settings.
            int code = Run(() => Program.Main(new[] { "/kc10" }), dialog =>
            {
                Assert.True(Get<Control>(dialog, "userControlScannerConfiguration").Visible);
                Assert.Equal("Capture Scanner Settings", dialog.Text);
                dialog.Close();
            }, messages);
            Assert.Equal(0, code);
            Assert.Empty(messages);
        }

        [Fact]
        public void TheLanguageChosenInPreferencesIsTheNextStartsAndCaptureIsSeen()
        {
            // The language value is removed so that the one saved from Preferences decides the
            // next start; a capture version of 10.0 makes Preferences report capture as installed.
            Action restoreLanguage = SetMachineValue(@"Software\Galtarix\VirtualRescan", Utilities.c_VRSLanguageID, null);
            Action restoreCapture = SetMachineValue(Utilities.c_regKeySoftware_Galtarix_AscentCapture, Utilities.c_kcCurrentVersion, "10.0");
            try
            {
                var messages = new List<string>();
                Run(() => Program.Main(new[] { "/admin" }), dialog =>
                {
                    Click(dialog, "barPreferences", "userControlVrsPreferences");
                    Control preferences = Get<Control>(dialog, "userControlVrsPreferences");
                    Assert.Contains("Capture installed: yes", Controls(preferences));
                    ((ComboBox)preferences.Controls["comboLanguage"]).SelectedItem = "German";
                    Get<SimpleButton>(dialog, "buttonClose").PerformClick();
                }, messages);

                string culture = null;
                Run(() => Program.Main(new[] { "/admin" }), dialog =>
                {
                    culture = Thread.CurrentThread.CurrentUICulture.Name;
                    dialog.Close();
                }, messages);
                Assert.Equal("de-DE", culture);
                Assert.Empty(messages);
            }
            finally
            {
                restoreCapture();
                restoreLanguage();
            }
        }

        [Fact]
        public void ASecondRunWhileOneIsOpenIsRefused()
        {
            var messages = new List<string>();
            int second = -1;
            int code = Run(() => Program.Main(new[] { "/admin" }), dialog =>
            {
                // The second run, on a thread of its own, waits for the first and gives up.
                second = Run(() => VACInvoker.GetInstance().Run(new AppStartupOptions(new[] { "console", "/deactivate" })), d => { }, messages);
                dialog.Close();
            }, messages);
            Assert.Equal(0, code);
            Assert.Equal(99, second);
            Assert.Contains("Another instance of Administration Console is already running", Assert.Single(messages));
        }

        [Fact]
        public void ASilentRunEndsAsNotRunningAndLeavesTheNextRunFree()
        {
            var messages = new List<string>();
            // Each run on a thread of its own, which ends after it: what the first keeps is left behind.
            Assert.Equal(3, Run(() => VACInvoker.GetInstance().Run(new AppStartupOptions(new[] { "console", "/deactivate" })), d => { }, messages));
            Assert.Equal(0, Utilities.GetAppState());
            Assert.Equal(3, Run(() => VACInvoker.GetInstance().Run(new AppStartupOptions(new[] { "console", "/deactivate" })), d => { }, messages));
            Assert.Empty(messages);
        }

        /// <summary>
        /// Depth-first: each child's text followed by its descendants' texts, all joined by
        /// newlines, so Assert.Contains can find a text at any depth.
        /// </summary>
        static string Controls(Control control)
        {
            return string.Join("\n", control.Controls.Cast<Control>().Select(c => c.Text + "\n" + Controls(c)));
        }
    }
}
