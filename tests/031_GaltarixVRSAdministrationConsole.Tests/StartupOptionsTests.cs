using Galtarix.VRS.Administration.Console;
using Galtarix.VRS.Administration.Console.Tools;
using Xunit;

namespace AdministrationConsole.Tests
{
    public class StartupOptionsTests
    {
        [Fact]
        public void TheSwitchIsTheSecondArgumentWithOrWithoutItsSignAndInAnyCase()
        {
            foreach (string option in new[] { "/ACTIVATE", "-activate", "activate" })
            {
                var options = new AppStartupOptions(new[] { "console", option });
                Assert.True(options.Activate, option);
                Assert.Equal(StartupSource.CommandLine, options.Source);
            }

            // Only the text after the first sign counts, and the first argument is never read.
            var doubled = new AppStartupOptions(new[] { "--scanner" , "Model A" });
            Assert.False(doubled.Scanner);
            Assert.Equal(StartupSource.DesktopIcon, doubled.Source);
            var alone = new AppStartupOptions(new[] { "/admin" });
            Assert.False(alone.VRSAdminUtility);
        }

        [Fact]
        public void ScannerSwitchesTakeTheNameThatFollows()
        {
            var named = new AppStartupOptions(new[] { "console", "/scanner", "Model A" });
            Assert.True(named.Scanner);
            Assert.Equal("Model A", named.DefaultScanner);

            var unnamed = new AppStartupOptions(new[] { "console", "/scanner" });
            Assert.True(unnamed.Scanner);
            Assert.Equal(string.Empty, unnamed.DefaultScanner);

            var capture = new AppStartupOptions(new[] { "console", "/kc10", "Model B" });
            Assert.Equal(StartupSource.KC10, capture.Source);
            Assert.Equal("Model B", capture.DefaultScanner);

            var add = new AppStartupOptions(new[] { "console", "/addscanner", "Model C" });
            Assert.True(add.Scanner);
            Assert.Equal(StartupSource.KC10FromAnnotationManager, add.Source);
            Assert.Equal(string.Empty, add.DefaultScanner);
        }

        [Fact]
        public void RegisterAloneOpensTheRegistrationElseTakesNameAndCode()
        {
            var alone = new AppStartupOptions(new[] { "console", "/register" });
            Assert.True(alone.Register);
            Assert.Equal(StartupSource.RegisterFromCommandLine, alone.Source);

            var nameOnly = new AppStartupOptions(new[] { "console", "/register", "Acme" });
            Assert.Equal(StartupSource.CommandLine, nameOnly.Source);
            Assert.Equal("Acme", nameOnly.RegName);
            Assert.Equal(string.Empty, nameOnly.RegCode);

            var demo = new AppStartupOptions(new[] { "console", "/toggledemomode" });
            Assert.True(demo.ToggleDemoMode);
            Assert.Equal(StartupSource.DesktopIcon, demo.Source);
        }
    }
}
