/*
 * Process result codes that commands return as int; zero is success, other values name the
 * failure.
 */
namespace PerfMonAgent
{
    internal enum ReturnCode
    {
        kOk = 0,
        kError = 1,
        kNoConfig = 2,
        kNoEventManifest = 3,
        kXperfNotStarted = 4,
        kErrorStartingMonitor = 5,

        kProxyAuthenticationRequired = 6, //407
        kNoRegisteration = 7,
        kSaveConfig = 8,
        kNoMonitor = 9
    }
}
