/*
 * Writes collaboration log messages as JSON events to a file under the user's local application
 * data folder through one Serilog logger. Logger.Instance lazily creates a shared Logger, and each
 * Logger builds its own Serilog pipeline in the constructor. Log casts the LogType value straight
 * to a Serilog level, so LogType's numeric values must line up with LogEventLevel's.
 */
using Serilog;
using Serilog.Events;
using System;
using System.IO;

namespace CollaborationUtils {
    public class Logger {

        private static Logger _instance;
        private readonly global::Serilog.Core.Logger _logger;
        public static Logger Instance {
            get {
                if (_instance == null) {
                    _instance = new Logger();
                }
                return _instance;
            }
        }

        public Logger() {
            // The resulting folder is LocalApplicationData\Autodesk\Autodesk Collaboration\Logs.
            var logDir = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),"Autodesk"),"Autodesk Collaboration","Logs");
            var logFilePath = Path.Combine(logDir, "Collaboration.log");

            // A Verbose minimum lets every level through. Shared mode lets several processes write
            // the same file, and the file is flushed every two seconds.
            _logger = new global::Serilog.LoggerConfiguration()
               .MinimumLevel.Verbose()
               .Enrich.WithProperty("ThreadId", "-1", false)
               .WriteTo.File(
                // The JSON formatter allows one to specify the formatting of the logging event timestamps.
                new global::Serilog.Formatting.Json.JsonFormatter(),
                logFilePath,
                LogEventLevel.Verbose,
                fileSizeLimitBytes: 1024 * 1024 * 1024, // One Gigabyte
                shared: true,
                flushToDiskInterval: TimeSpan.FromSeconds(2),
                retainedFileCountLimit: 31

            ).CreateLogger();
        }

        public void Log(LogType logType, string message) {
            _logger.Write((LogEventLevel)logType, message);
        }
    }
}
