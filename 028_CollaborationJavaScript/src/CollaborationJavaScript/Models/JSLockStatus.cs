/*
 * Lock data in plain form: LockTime is Unix milliseconds, or 0 with empty display text when the
 * source time is unset, and State is the enum member's name.
 */
using Autodesk.DesktopConnector.API;
using CollaborationJavaScript.Utils;
using Newtonsoft.Json;

namespace CollaborationJavaScript.Models
{
    public class JSLockStatus
    {
        public string Id { get; set; }
        public string LockOwner { get; set; }
        public long LockTime { get; set; }
        public string LockTimeDisplayText { get; set; }
        public string State { get; set; }
    }
}
