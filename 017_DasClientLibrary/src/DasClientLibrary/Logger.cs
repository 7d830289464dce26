using System.Threading;
using System.Collections.Concurrent;

namespace DasClientLibrary
{

/// <summary>
/// A simple logging utility.
/// </summary>
internal class Logger : IDisposable
{
    private string LogFile { get; set; }
    private bool AppendMode { get; set; }
    /// <summary>
    /// Unbounded, so Log never blocks the caller.
    /// </summary>
    private readonly BlockingCollection<string> logQueue = new BlockingCollection<string>();
    private StreamWriter logFileStream = null;
    private readonly Mutex mutex;
    private readonly CancellationTokenSource cancellationTokenSource = new CancellationTokenSource();
    private readonly Task logTask;

    /// <summary>
    /// Initializes a new instance of the <see cref="Logger"/> class.
    /// </summary>
    /// <param name="logFile">The path to the log file.</param>
    /// <param name="append">A value indicating whether to append to the log file.</param>
    public Logger(string logFile, bool append = true)
    {
        LogFile = logFile;
        AppendMode = append;
            // The named mutex is shared by every Logger in every process on the machine, so writes
            // interleave only as whole lines.
            mutex = new Mutex(false, "Global\\DasServiceLogMutex");
            // LongRunning gives the consumer its own thread rather than a pool thread.
            logTask = Task.Factory.StartNew(ProcessLogQueue, cancellationTokenSource.Token, TaskCreationOptions.LongRunning, TaskScheduler.Default);
        }

        public bool Verb {get; set;}

    /// <summary>
    /// Logs a message.
    /// </summary>
    /// <param name="msg">The message to log.</param>
        public void Log(string msg)
        {
            // With Verb false, messages are discarded rather than queued.
            if (Verb)
                logQueue.Add(msg);
        }

    private void ProcessLogQueue()
    {
        foreach (var logEntry in logQueue.GetConsumingEnumerable(cancellationTokenSource.Token))
        {
            try
            {
                mutex.WaitOne();
                if (logFileStream == null)
                {
                    // Opened on the first entry, so a logger that writes nothing creates no file.
                    // AutoFlush sends each line to disk at once.
                    logFileStream = new StreamWriter(LogFile, AppendMode) { AutoFlush = true };
                }
                logFileStream.WriteLine("DasService: " + logEntry);
            }
            catch (Exception ex)
            {
                // If a write fails, the entry goes to the console instead.
                Console.WriteLine("DasService: " + logEntry + " " + ex.Message);
            }
            finally
            {
                mutex.ReleaseMutex();
            }
        }
    }

    /// <summary>
    /// Disposes the object.
    /// </summary>
    public void Dispose()
    {
        Dispose(true);
        GC.SuppressFinalize(this);
    }

    protected virtual void Dispose(bool disposing)
    {
        if (disposing)
        {
            // Signal the background task to stop accepting new items; it writes those still queued.
            logQueue.CompleteAdding();

            // Wait for the background task to complete.
            try
            {
                // Wait wraps the task's exceptions in an AggregateException. They are printed, not
                // rethrown.
                logTask.Wait();
            }
            catch (AggregateException ex)
            {
                foreach (var innerException in ex.InnerExceptions)
                {
                    Console.WriteLine("Logging task error: " + innerException.Message);
                }
            }
            // Cancelled only once the task has ended, so the queued entries are not cut short.
            cancellationTokenSource.Cancel();

            // Closed only after the task has ended, so no write can race the close.
            if (logFileStream != null)
            {
                logFileStream.Close();
                logFileStream.Dispose();
                logFileStream = null;
            }
            mutex?.Dispose();
            cancellationTokenSource.Dispose();
        }
    }
}
}
