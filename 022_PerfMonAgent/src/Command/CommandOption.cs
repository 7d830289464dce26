namespace PerfMonAgent.Command
{
    /// <summary>
    /// Cast to int as keys of the argument dictionary, so the order here sets each key.
    /// </summary>
    enum CommandOption
    {
        kUserId = 0,
        kProcessId,
        kConfig,
        kTrace,
        kVernum,
        kMergedLogFileName,
        kDoNotSend,
        kAuthen,
        kAnalyzeOnly,
        kResultFile,
        kCancel,
        kUPIInfo
    }
}
