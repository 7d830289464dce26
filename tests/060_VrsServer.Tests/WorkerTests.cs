/*
 * xUnit tests drive VrsServer.exe end to end through Worker, sharing one Xvfb display across the
 * class as a fixture. Each test starts its own worker, queues requests and checks answers, output
 * images, exit codes and log text.
 */
using System.Drawing;
using System.IO;
using Galtarix.Eclipse.Toolkit;
using Galtarix.Eclipse.Toolkit.Pages;
using Xunit;

namespace VrsServer.Tests
{
    public class WorkerTests : IClassFixture<Display>
    {
        readonly Display display;

        public WorkerTests(Display display) { this.display = display; }

        /// <summary>
        /// Output names are the input name plus ".tif"; a null back image gives the output name
        /// ".tif" by string concatenation.
        /// </summary>
        static VrsRequest Sheet(int number, Page.AutoProfileState state, string profile, string front, string back = null) => new VrsRequest
        {
            SheetSerialNumber = number, ProfilePath = profile, VrsCmdString = "deskew",
            FrontInfo = { AutoProfileState = state, InputImageFilename = front, OutputImageFilename = front + ".tif" },
            BackInfo = { InputImageFilename = back, OutputImageFilename = back + ".tif" },
        };

        /// <summary>
        /// A classification request with confidence threshold 50 and no profile or command string.
        /// </summary>
        static VrsRequest Classify(int number, string image) => new VrsRequest
        {
            SheetSerialNumber = number,
            FrontInfo = { AutoProfileState = Page.AutoProfileState.StateClassify, ClassifierImageFilename = image, ClassifierConfidenceThreshold = 50 },
        };

        [Fact]
        public void SheetsAreProcessedAndAnsweredWithTheirResultsAndTimes()
        {
            // "/idDesk1" is why the engine log lines checked below begin with "Desk1:".
            using (var worker = new Worker(display, "/idDesk1"))
            {
                string letter = worker.Image("letter.png", Color.White, Color.Black);
                string photo = worker.Image("photo.png", Color.SteelBlue, Color.Orange);
                string profile = Path.Combine(worker.Dir, "invoice.prf");
                // An empty profile file is enough; its name, without extension, comes back as
                // ProfileName "invoice".
                File.WriteAllText(profile, "");
                var duplex = Sheet(1, Page.AutoProfileState.StateProfile, profile, letter, photo);
                // Only sheet 1 sets DSO, so the engine log shows DSO 1 for it and DSO 0 for sheet
                // 2.
                duplex._DSO = 1;
                worker.Queue.Add(duplex);
                worker.Queue.Add(Sheet(2, Page.AutoProfileState.StateDocClass, profile, photo));
                worker.Queue.Add(Classify(3, photo));
                worker.Queue.Add(Sheet(4, Page.AutoProfileState.StateProfile, profile, null));

                // Taken in arrival order; the serial-number check then proves the worker answered
                // in queue order.
                VrsResponse first = worker.Response(), second = worker.Response(), third = worker.Response(), fourth = worker.Response();
                Assert.Equal(new[] { 1, 2, 3, 4 }, new[] { first.SheetSerialNumber, second.SheetSerialNumber, third.SheetSerialNumber, fourth.SheetSerialNumber });
                Assert.Equal(("invoice", 100), (first.ProfileName, first.Confidence));
                Assert.Equal("invoice", second.ProfileName);
                Assert.Equal("Color", third.ProfileName);
                Assert.True(first.ElapsedTime > 0 && first.CPUTime >= 0);
                // photo.png.tif is written both as sheet 1's back and sheet 2's front; its size
                // must match the 340×220 input.
                using (var output = Image.FromFile(photo + ".tif"))
                    Assert.Equal(new Size(340, 220), output.Size);
                Assert.True(File.Exists(letter + ".tif"));

                // No licence validator came with the images: they run at the one-page level; a sheet without images at professional.
                string[] engine = worker.EngineLog.Split('\n');
                Assert.Contains("Desk1: sheet " + letter, engine[1]);
                Assert.Contains("level 1, DSO 1", engine[1]);
                Assert.Contains("level 1, DSO 0", engine[2]);
                Assert.Contains("level 2", engine[3]);
            }
        }

        [Fact]
        public void MissingInputImageIsReportedAndEndsTheWorker()
        {
            using (var worker = new Worker(display, ""))
            {
                string missing = Path.Combine(worker.Dir, "missing.png");
                worker.Queue.Add(Sheet(1, Page.AutoProfileState.StateProfile, "invoice.prf", missing));
                // The failure raises message boxes, which EndAfterMessages dismisses until the
                // worker exits.
                Assert.NotEqual(0, worker.EndAfterMessages());
                Assert.Contains("VRS Server unhandled exception: FileNotFoundException.\n" + missing, worker.Log);
                // A failed sheet produces no answer at all.
                Assert.Empty(worker.Queue.Responses);
            }
        }

        [Fact]
        public void UnreadableClassifierImageIsLoggedAndEndsTheWorker()
        {
            using (var worker = new Worker(display, ""))
            {
                string missing = Path.Combine(worker.Dir, "missing.png");
                worker.Queue.Add(Classify(1, missing));
                Assert.NotEqual(0, worker.EndAfterMessages());
                Assert.Contains("Classifier failed", worker.Log);
                Assert.Contains("args=" + missing, worker.Log);
                Assert.Contains("unhandled exception: ToolkitException.", worker.Log);
            }
        }

        /// <summary>
        /// An unknown option with a URL, and no options without a URL, must both end with exit code
        /// 1.
        /// </summary>
        [Theory]
        [InlineData("/x", true)]
        [InlineData("", false)]
        public void UnknownOptionOrMissingQueueUrlIsRefused(string options, bool withUrl)
        {
            using (var worker = new Worker(display, options, withUrl))
                Assert.Equal(1, worker.EndAfterMessages());
        }

        [Fact]
        public void WorkerEndsWhenTheQueueFails()
        {
            using (var worker = new Worker(display, "/show"))
            {
                worker.Queue.Add(Sheet(1, Page.AutoProfileState.StateProfile, "invoice.prf", null));
                Assert.Equal(1, worker.Response().SheetSerialNumber);
                // After Close each ReceiveRequest throws, and the worker must give up after ten
                // failures and exit with 0 within 30 s.
                worker.Queue.Close();
                Assert.True(worker.Process.WaitForExit(30000));
                Assert.Equal(0, worker.Process.ExitCode);
                Assert.Contains("failed to ReceiveRequest 10 times", worker.Log);
            }
        }
    }
}
