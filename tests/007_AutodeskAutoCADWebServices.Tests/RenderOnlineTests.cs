/*
 * Runs the cloud-render plug-in through the CadHost runner. Registry values set the service
 * addresses and the signed-in user, drawing fixtures are copied to fresh folders, and the host
 * runs the plug-in with commands and scripted standard input. Most tests start the RenderService
 * stub and point the production addresses at it. They then check the job stages and balloons the
 * host prints, and the files the stub writes under its data folder. The client address properties
 * and RenderJobManager.Current are read or hooked here, around the runs. Registry changes outlast
 * a test, so tests that sign out or name a server end by signing "ann" in again.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Autodesk.AutoCAD.WebServices.Clients.Neon;
using Autodesk.AutoCAD.WebServices.Clients.RaaS;
using Autodesk.AutoCAD.WebServices.Clients.S3;
using Autodesk.AutoCAD.WebServices.CloudRender;
using Autodesk.AutoCAD.WebServices.CloudRender.Data;
using CadHostTests;
using Microsoft.Win32;
using Xunit;

namespace AcCloudRender.Tests
{
    /// <summary>
    /// The plug-in loaded and RENDERONLINE run through the CadHost runner, on drawings made for the purpose,
    /// against stubs/RenderService started on a free port; the host's addresses and the signed-in user are
    /// set in the registry first. DELAY keeps the host's main thread running while a job goes on.
    /// </summary>
    public class RenderOnlineTests
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "AcCloudRender.dll");
        /// <summary>
        /// The host's per-application key under HKLM. SetUrls writes one value per service and
        /// prefix into it, such as RAASPRODURL.
        /// </summary>
        const string Urls = @"Software\CadHost\R25.1\Applications\AcCloudRender";

        static void SignIn(string user, string server = null)
        {
            // A null user or server deletes that value; the false argument makes a missing value
            // no error.
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\CadHost\WebServices"))
            {
                if (user == null) key.DeleteValue("LoginUserName", false); else key.SetValue("LoginUserName", user);
                if (server == null) key.DeleteValue("Server", false); else key.SetValue("Server", server);
            }
        }

        static void SetUrls(string prefix, string url)
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(Urls))
                foreach (string service in new[] { "RAAS", "NEON", "S3" })
                    key.SetValue(service + prefix + "URL", url);
        }

        /// <summary>A copy of the drawing in a folder of its own (the job packs and saves it).</summary>
        static string Drawing(string name)
        {
            // The folder is unique to each call and is not deleted afterwards.
            string folder = Path.Combine(Path.GetTempPath(), "p007-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            File.Copy(Path.Combine(Dir, name), Path.Combine(folder, name));
            return Path.Combine(folder, name);
        }

        static string Run(string drawing, string input, params string[] commands) => Run(drawing, input, new Action<Form>[0], commands);

        static string Run(string drawing, string input, Action<Form>[] users, params string[] commands)
        {
            // --drawing opens the copy, the plug-in loads, and then the commands run in order;
            // input answers their prompts.
            var run = HostRun.Run(new[] { "--drawing", drawing, Plugin }.Concat(commands).ToArray(), input, false, users);
            Assert.True(run.code == 0, run.output);
            return run.output;
        }

        /// <summary>stubs/RenderService on a free port (production addresses point at it); stopped when disposed.</summary>
        sealed class Service : IDisposable
        {
            readonly Process process;
            public readonly string Url, Data = Path.Combine(Path.GetTempPath(), "p007-service-" + Guid.NewGuid().ToString("N"));

            public Service(string options = "")
            {
                // Binding to port 0 lets the system choose a free port, which is read and then
                // released for the stub to bind.
                var free = new TcpListener(IPAddress.Loopback, 0);
                free.Start();
                int port = ((IPEndPoint)free.LocalEndpoint).Port;
                free.Stop();
                Url = "http://127.0.0.1:" + port;
                // The stub gets --queries 1 plus any extra options. Its data folder is where the
                // tests look for results, storage and notifications.
                process = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Dir, "RenderService.exe") + "\" --port " + port + " --data \"" + Data + "\" --queries 1 " + options)
                { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true });
                // Reading the stub's first line waits until it has started, before the addresses
                // are switched to it.
                Assert.StartsWith("Render service on", process.StandardOutput.ReadLine());
                // Only the PROD addresses change, so the user must be signed in with no server
                // value for the plug-in to reach this stub.
                SetUrls("PROD", Url);
            }

            public string Get(string path)
            {
                var request = WebRequest.Create(Url + path);
                // Calls the stub directly, bypassing the plug-in, with a fixed bearer token; the
                // cancel test uses this.
                request.Headers.Add("Authorization", "Bearer test");
                using (var reader = new StreamReader(request.GetResponse().GetResponseStream()))
                    return reader.ReadToEnd();
            }

            public void Dispose()
            {
                // A blank line on standard input stops the stub, and the wait is capped at five
                // seconds.
                process.StandardInput.WriteLine();
                process.WaitForExit(5000);
            }
        }

        [Fact]
        public void LoadingSetsTheAddressesOfTheServerInUseOrTheFallbacks()
        {
            // Two loopback addresses that nothing needs to serve. The test only checks which one
            // the clients take, read from their static properties after each run.
            SetUrls("PROD", "http://127.0.0.1:1");
            SetUrls("STAGING", "http://127.0.0.1:2");
            SignIn("ann");
            Run(Drawing("tower.dwg.txt"), "");
            Assert.Equal(new[] { "http://127.0.0.1:1", "http://127.0.0.1:1", "http://127.0.0.1:1" }, new[] { RaaSClient.ServiceUrl, NeonClient.WebSiteUrl, S3Client.ServiceUrl });

            // With Server set to Staging, the STAGING values are used.
            SignIn("ann", "Staging");
            Run(Drawing("tower.dwg.txt"), "");
            Assert.Equal(new[] { "http://127.0.0.1:2", "http://127.0.0.1:2", "http://127.0.0.1:2" }, new[] { RaaSClient.ServiceUrl, NeonClient.WebSiteUrl, S3Client.ServiceUrl });

            // One address missing: all three fall back together.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(Urls))
                key.DeleteValue("NEONSTAGINGURL");
            Run(Drawing("tower.dwg.txt"), "");
            Assert.Equal(new[] { "https://render-service.example", "https://render-gallery.example", "https://render-service.example" }, new[] { RaaSClient.ServiceUrl, NeonClient.WebSiteUrl, S3Client.ServiceUrl });
            // Signs in again without a server, so later tests use the PROD addresses.
            SignIn("ann");
        }

        [Fact]
        public void RenderOnlineConvertsUploadsAndRendersTheChosenViewsAndTheMenuItemOpensTheGallery()
        {
            using (var service = new Service())
            {
                SignIn("ann");
                string browser = Path.Combine(service.Data, "opened.txt");
                string bin = Path.Combine(service.Data, "bin");
                Directory.CreateDirectory(bin);
                // A fake xdg-open placed first on PATH appends each URL it receives to opened.txt,
                // so the gallery opening can be checked without a browser.
                File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$1\" >> \"" + browser + "\"\n");
                Process.Start("chmod", "+x \"" + Path.Combine(bin, "xdg-open") + "\"").WaitForExit();
                Environment.SetEnvironmentVariable("PATH", bin + Path.PathSeparator + Environment.GetEnvironmentVariable("PATH"));

                // The first answer names Side, which is rejected with a message before the views
                // are asked for again. DELAY keeps the host running while the job goes on.
                string output = Run(Drawing("tower.dwg.txt"), "Front, Side\nfront, Top\nYes\n16000\nM1\n", "RENDERONLINE", "DELAY", "INFOCENTER");

                Assert.Contains("No view named \"Side\".", output);
                var stages = Regex.Matches(output, @"Cloud Render tower\.dwg\.txt: (\w+)").Cast<Match>().Select(m => m.Groups[1].Value);
                // The four stages each appear exactly once, in this order.
                Assert.Equal(new[] { "Converting", "Uploading", "Rendering", "Completed" }, stages);
                Assert.Contains("Command: _-etransmit _create", output);
                Assert.Contains("[balloon 1] Cloud Rendering - tower.dwg.txt is being rendered.", output);
                Assert.Contains("[balloon 2] Cloud Render Complete - tower.dwg.txt is rendered.", output);
                Assert.Contains("M1 Complete", output);
                Assert.True(File.Exists(Path.Combine(service.Data, "results", "ann", "tower.dwg.txt-Front.jpeg")));
                Assert.True(File.Exists(Path.Combine(service.Data, "results", "ann", "tower.dwg.txt-Top.jpeg")));
                // The stub's storage folder holds a single upload, whose first line starts with
                // this header.
                Assert.StartsWith("SPD 1 tower.dwg.txt", File.ReadAllLines(Directory.GetFiles(Path.Combine(service.Data, "storage")).Single())[0]);
                Assert.Equal("1", File.ReadAllText(Path.Combine(service.Data, "notify", "ann")));
                // The browser starts on its own.
                for (int i = 0; i < 50 && !File.Exists(browser); i++)
                    System.Threading.Thread.Sleep(100);
                // After at most 50 polls of 100 ms, about five seconds, the file must hold the
                // gallery address with the user's id.
                Assert.Equal(service.Url + "/index.aspx?uid=ann", File.ReadAllText(browser).Trim());
            }
        }

        [Fact]
        public void ASecondJobRunsBesideTheFirstAndACancelledRenderingCancelsItsJob()
        {
            using (var service = new Service())
            {
                SignIn("ann");
                // When a job whose only view is Front reaches Rendering, its first rendering is
                // cancelled on the stub; the Top job is left to finish.
                RenderJobEventHandler cancelFront = (s, e) =>
                {
                    if (e.RenderJob.Status == RenderJobStatus.Rendering && e.RenderJob.Setting.Views.SequenceEqual(new[] { "Front" }))
                        service.Get("/render/cancel?id=" + e.RenderJob.Renderings[0].Id);
                };
                // RenderJobManager.Current is shared, so the handler is removed in finally
                // whatever the outcome.
                RenderJobManager.Current.RenderJobStatusChanged += cancelFront;
                try
                {
                    string drawing = Drawing("tower.dwg.txt");
                    // Two RENDERONLINE runs in one host session, each followed by DELAY; the input
                    // answers both commands' prompts in turn.
                    string output = Run(drawing, "Front\nNo\n3000\nTop\nNo\n16000\n", "RENDERONLINE", "DELAY", "RENDERONLINE", "DELAY");
                    var stages = Regex.Matches(output, @"Cloud Render tower\.dwg\.txt: (\w+)").Cast<Match>().Select(m => m.Groups[1].Value).ToList();
                    // Eight stage lines: the first six are the two jobs' starting stages in order.
                    // The last two may finish in either order, so they are sorted before
                    // comparing.
                    Assert.True(stages.Count == 8, output);
                    Assert.Equal(new[] { "Converting", "Uploading", "Rendering", "Converting", "Uploading", "Rendering" }, stages.Take(6));
                    Assert.Equal(new[] { "Cancelled", "Completed" }, stages.Skip(6).OrderBy(s => s));
                    // No cancelled Front job may remain in the manager's job list.
                    Assert.DoesNotContain(RenderJobManager.Current.RenderJobs, j => j.Setting.Views.SequenceEqual(new[] { "Front" }) && j.Status == RenderJobStatus.Cancelled);
                    Assert.True(File.Exists(Path.Combine(service.Data, "results", "ann", "tower.dwg.txt-Top.jpeg")));
                    Assert.False(File.Exists(Path.Combine(service.Data, "results", "ann", "tower.dwg.txt-Front.jpeg")));
                }
                finally
                {
                    RenderJobManager.Current.RenderJobStatusChanged -= cancelFront;
                }
            }
        }

        [Fact]
        public void AFailedUploadOrASignedOutUserEndsTheJob()
        {
            // --max-upload 10 makes the stub refuse the upload. The failure line must carry 413,
            // one failure balloon appears, and no results folder is made.
            using (var service = new Service("--max-upload 10"))
            {
                SignIn("ann");
                string output = Run(Drawing("tower.dwg.txt"), "\nNo\n3000\n", "RENDERONLINE", "DELAY");
                Assert.Matches(@"Cloud Render tower\.dwg\.txt: Failed \(.*413", output);
                Assert.Contains("[balloon 1] Cloud Render Failed - An error occurred when rendering the drawing.", output);
                Assert.False(Directory.Exists(Path.Combine(service.Data, "results")));

                // With no user signed in, the job stops after Converting with UserLoggedOut and
                // shows no balloon.
                SignIn(null);
                output = Run(Drawing("tower.dwg.txt"), "\nNo\n3000\n", "RENDERONLINE", "DELAY");
                var stages = Regex.Matches(output, @"Cloud Render tower\.dwg\.txt: (\w+)").Cast<Match>().Select(m => m.Groups[1].Value);
                Assert.Equal(new[] { "Converting", "UserLoggedOut" }, stages);
                Assert.DoesNotContain("balloon", output);
                SignIn("ann");
            }
        }

        [Fact]
        public void TheDrawingNeedsA3DObjectAndANamedView()
        {
            SignIn("ann");
            // Each fixture is refused with its own message: the first needs a 3D object, the
            // second a view.
            Assert.Contains("You can only render a view with 3D objects.", Run(Drawing("plan.dwg.txt"), "", "RENDERONLINE"));
            Assert.Contains("The Cloud Render command only works with a view.", Run(Drawing("noview.dwg.txt"), "", "RENDERONLINE"));
        }

        [Fact]
        public void AChangedDrawingIsSavedFirstWhenTheUserAgrees()
        {
            // While signed out the job cannot get past Converting, so only the save step and the
            // start of conversion are checked.
            SignIn(null);
            string drawing = Drawing("tower.dwg.txt");
            // Appending DBMOD 1 marks the copy as changed, so RENDERONLINE asks through a message
            // box before saving.
            File.AppendAllText(drawing, "SYSVAR DBMOD 1\n");

            // Cancel in the box stops the command: nothing is converted, and the file keeps DBMOD
            // 1.
            string output = Run(drawing, "\nNo\n", new Action<Form>[] { box => Answer(box, DialogResult.Cancel) }, "RENDERONLINE");
            Assert.DoesNotContain("Converting", output);
            Assert.Contains("SYSVAR DBMOD 1", File.ReadAllText(drawing));

            // OK runs _qsave, which writes DBMOD 0, and then conversion starts.
            output = Run(drawing, "\nNo\n2000\n", new Action<Form>[] { box => Answer(box, DialogResult.OK) }, "RENDERONLINE", "DELAY");
            Assert.Contains("Command: _qsave", output);
            Assert.Contains("SYSVAR DBMOD 0", File.ReadAllText(drawing));
            Assert.Contains("Cloud Render tower.dwg.txt: Converting", output);
            SignIn("ann");
        }

        /// <summary>Answers a message box with the button of that result.</summary>
        static void Answer(Form box, DialogResult result) => box.Controls.OfType<Button>().Single(b => b.Text == result.ToString()).PerformClick();
    }
}
