/*
 * Holds an endpoint and a token, and captures the current process id as a decimal string when
 * constructed.
 */
using System.Diagnostics;

namespace CollaborationJavaScript.Models
{
    public class JSWebInfo
    {
        public JSWebInfo()
        {
            ProcessId = Process.GetCurrentProcess ().Id.ToString ();
        }
        public string EndPoint { get; set; }
        public string Token { get; set; }

        public string ProcessId { get; set; }
    }
}
