namespace DasClientLibrary
{
/// <summary>
/// Represents the configuration for the Das.Local service.
/// </summary>
public class DasLocalConfiguration
{
    /// <summary>
    /// Gets or sets the timeout value the service is prepared to wait before deciding to shutdown a non-interactive process itself If no work is submitted via this process.
    /// </summary>
    /// <remarks>
    /// Alternative to setting this as an environment variable, specify IdleTimeout as a client HTTP header name prefixed with X-DAS-OPT- at the time of process creation.
    /// Note that this timeout does not apply to interactive processes and only kicks in when the current process runspace becomes idle.
    /// Subsequently, we check for a submitted Work Item using an HTTP Long lived polling HTTP request (with a 30s timeout).
    /// https://en.wikipedia.org/wiki/Session_(computer_science)#:~:text=A%20new%20session%20in%20a,is%20destroyed%20or%20terminated%20otherwise.
    /// https://en.wikipedia.org/wiki/HTTP_persistent_connection#:~:text=An%20HTTP%20persistent%20connection%2C%20also%20called%20HTTP%20keep-alive%2C,underlying%20TCP%20connection%20on%20multiple%20requests.
    /// </remarks>
    public TimeSpan IdleTimeout { get; set; } = TimeSpan.FromSeconds(30);

    /// <summary>
    /// Gets or sets the timeout value from the time the work item is submitted after which the process will be aborted.
    /// </summary>
    /// <remarks>
    /// This timeout applies to all (non-interactive and interactive) processes to control the time spent in processing a work item. There is no absolute timeout that can be specified, but can be augmented dynamically per work item.
    /// Alternative to setting this as an environment variable, specify JobTimeout as a client HTTP header name prefixed with X-DAS-OPT- at the time of process creation.
    /// Note that this is a process specific timeout, and you can override this per-work item by specifying LimitProcessingTimeSec in the work item data object.You cannot override this to specify a longer duration than this value, but only a shorter one. 
    /// </remarks>
    public TimeSpan JobTimeout { get; set; } = TimeSpan.FromMinutes(30);

    /// <summary>
    /// Gets or sets the max number of AutoCAD instances Das.Local can run concurrently.
    /// </summary>
    /// <remarks> 
    /// AutoCAD engine normally uses about 500MB to 1.3GB memory.
    /// </remarks>
    public int MaxParallelism { get; set; } = Math.Max(1, Environment.ProcessorCount/2);
    /// <summary>
    /// Gets or sets max percentage of MaxWorkingSetMemory can be used by Das.Local
    /// </summary>
    /// <remarks>
    /// The default value is 50, that means the process will be terminated if it uses more than 50% of the MaxWorkingSetMemory.
    /// The valid values are from 10 to 100.
    /// </remarks>
    public int MaxWorkingSetRate { get; set; } = 50;
    /// <summary>
    /// Gets or sets the maximum percentage of CPU usage that can be utilized by Das.Local.
    /// </summary>
    /// <remarks>
    /// The default value is 50, which means that the process will have a CPU usage limit of 50% on Windows Operating System (OS) 
    /// or will be assigned low execution priority level on other platforms. 
    /// The valid values range from 10 to 100.
    /// </remarks>
    public int MaxCpuRate { get; set; } =50;

    /// <summary>
    /// Gets or sets the preferred port number for binding that can be specified.
    /// </summary>
    /// <remarks>
    /// The default value is 6000. Please note that this may not be the actual port number, as the Das.Local service will attempt to reuse the specified port. 
    /// If the port is already in use, the Das.Local service will start on the next available port to ensure successful binding.
    /// </remarks>
    public int PreferredPort { get; set; } = 6000;

}

}
