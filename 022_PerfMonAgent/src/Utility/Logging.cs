/*
 * Collects trace lines in memory through a Trace listener when tracing is enabled, and appends
 * them to a file on request. TraceEnabled must be set before InitTraces, and InitTraces must run
 * before FlushTraces, because the stream exists only after InitTraces runs with tracing on.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace PerfMonAgent.Utility
{
    class Logging
    {
        public static bool TraceEnabled { get; set; }
        static TextWriterTraceListener _traceListener;
        static TextWriter _traceWriter;
        static MemoryStream _traceStream;

        public static void InitTraces()
        {
            if(TraceEnabled)
            {
                _traceStream =  new MemoryStream();
                _traceWriter = new StreamWriter(_traceStream);
                _traceListener = new TextWriterTraceListener(_traceWriter);
                Trace.Listeners.Add(_traceListener);
            }
        }

        public static void FlushTraces ()
        {
            if(TraceEnabled)
            {
                // Appends to CalreLiaTrace.txt in the roaming AppData folder. The whole buffer is
                // copied each time, so a second call writes the earlier lines again.
                using (StreamWriter fileWriter = new StreamWriter((Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "CalreLiaTrace.txt")), true)) 
                {
                    // Trace.Flush pushes the StreamWriter's buffered text into the memory stream
                    // before the copy. The position is then restored so later traces keep
                    // appending at the end.
                    Trace.Flush();
                    long savedPosition = _traceStream.Position;
                    _traceStream.Seek(0, SeekOrigin.Begin);
                    _traceStream.CopyTo(fileWriter.BaseStream);
                    _traceStream.Seek(savedPosition, SeekOrigin.Begin);
                }
            }
        }
        public static void TraceMessage(string message)
        {
            if(TraceEnabled)
            {
                // Each line carries the UTC time, the process id and the message, for example
                // "<time> : 4120 : Starting CalreLia process 4120".
                Trace.TraceInformation("{0} : {1} : {2}\n", DateTime.UtcNow, Process.GetCurrentProcess().Id, message);
            }
        }

        /// <summary>
        /// ToString includes the exception type, message and stack trace.
        /// </summary>
        public static void ReportException(Exception e)
        {
            TraceMessage(e.ToString());
        }
    }
}
