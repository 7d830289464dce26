/*
 * Runs DummyService.exe under mono with its standard output captured, and checks that /v prints
 * the current directory and the command line while another argument prints nothing.
 */
using System.Diagnostics;
using System.IO;
using Xunit;

namespace DummyService.Tests
{
    public class ProgramTests
    {
        static (int code, string output) Run(string args)
        {
            var exe = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "DummyService.exe");
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + args) { RedirectStandardOutput = true, UseShellExecute = false };
            using (var p = Process.Start(psi))
            {
                // Reading all the output before WaitForExit keeps the child from blocking on a
                // full pipe; the arguments are appended unquoted.
                var output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return (p.ExitCode, output);
            }
        }

        [Fact]
        public void VerboseSwitchPrintsDirectoryAndCommandLine()
        {
            var (code, output) = Run("/v");
            Assert.Equal(0, code);
            Assert.Contains("Current directory: '", output);
            Assert.Contains("/v", output);
        }

        [Fact]
        public void WithoutSwitchPrintsNothing()
        {
            var (code, output) = Run("other");
            Assert.Equal(0, code);
            Assert.Equal("", output);
        }
    }
}
