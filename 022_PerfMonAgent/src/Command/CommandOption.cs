namespace PerfMonAgent.Command
{
    /// <summary>
    /// Cast to int as keys of the argument dictionary, so the order here sets each key.
    /// </summary>
    enum CommandOptions
    {
        kUserID = 0,
        kPid,
        kConfig,
        kTrace,
        kVerNum,
        kFileName,
        kDoNotSendReport,
        kAuthen,
        kAnalyzeOnly,
        kResult,
        kCancel,
        kUpi
    }

    /// <summary>
    /// The argument dictionary's keys as ints, for lookups in it.
    /// </summary>
    static class CommandParameter
    {
        public const int kTrace = (int)CommandOptions.kTrace;
    }
}
