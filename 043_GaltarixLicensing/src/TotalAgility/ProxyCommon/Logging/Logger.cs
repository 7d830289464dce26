namespace Galtarix.Licensing.TotalAgility.ProxyCommon.Logging
{
    using System;
    using System.Globalization;

    /// <summary>
    /// The log of one class of the assembly: each line carries the time, the level, the class and
    /// the activity that the thread is in, and goes to standard error.
    /// </summary>
    public class Logger
    {
        [ThreadStatic]
        private static string currentActivity;

        private readonly string category;

        private Logger(string category)
        {
            this.category = category;
        }

        public static Logger GetAssemblyLogger<T>()
        {
            return new Logger(typeof(T).Name);
        }

        /// <summary>
        /// Names the activity of the calling thread until the result is disposed, when the
        /// activity that it replaced is current again.
        /// </summary>
        public IDisposable StartNewActivity(string activityName)
        {
            return new Activity(activityName);
        }

        public void LogVerbose(string format, params object[] args)
        {
            this.Log("Verbose", format, args);
        }

        public void LogWarning(string format, params object[] args)
        {
            this.Log("Warning", format, args);
        }

        public void LogError(string format, params object[] args)
        {
            this.Log("Error", format, args);
        }

        private void Log(string level, string format, object[] args)
        {
            Console.Error.WriteLine(
                "{0} {1} [{2}] {3}: {4}",
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture),
                level,
                this.category,
                currentActivity,
                string.Format(CultureInfo.InvariantCulture, format, args));
        }

        private sealed class Activity : IDisposable
        {
            private readonly string previous = currentActivity;

            public Activity(string name)
            {
                currentActivity = name;
            }

            public void Dispose()
            {
                currentActivity = this.previous;
            }
        }
    }
}
