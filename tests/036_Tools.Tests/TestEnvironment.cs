using System;
using System.IO;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Tools.Tests
{
    /// <summary>
    /// Points the per-user application data folder (XDG_CONFIG_HOME under Mono) at an emptied temporary
    /// folder before the first settings class is used, so that the tests leave the user's settings alone.
    /// </summary>
    static class TestEnvironment
    {
        public static readonly string AppData;

        static TestEnvironment()
        {
            AppData = Path.Combine(Path.GetTempPath(), "036_Tools.Tests");
            if (Directory.Exists(AppData))
            {
                Directory.Delete(AppData, true);
            }
            Directory.CreateDirectory(AppData);
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", AppData);
        }

        public static void Init()
        {
        }
    }
}
