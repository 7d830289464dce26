namespace Galtarix.ACService
{
    /// <summary>
    /// The logs that the capture service host offers its service modules.
    /// </summary>
    public interface IServiceUtil
    {
        void WriteEventLogEntryWarning(string strMessage);

        /// <summary>One entry of the capture error log.</summary>
        void WriteCaptureLogEntry(string strSource, int nModule, int nOperation, int nScanModule, int nBatchModule,
            int nSeverity, string strMessage, string strDetail, string strStackTrace);
    }
}
