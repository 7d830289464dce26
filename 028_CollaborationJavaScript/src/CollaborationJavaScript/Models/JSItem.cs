/*
 * Item data in plain properties. The Item conversion in ExtensionUtils fills every field except
 * LockStatus, Properties and Thumbnail, and it leaves those null.
 */
using Autodesk.DesktopConnector.API;
using CollaborationJavaScript.Utils;
using Newtonsoft.Json;
using System.Collections.Generic;

namespace CollaborationJavaScript.Models
{
    public class JSItem
    {
        /// <summary>
        /// This is "dc-urn:" plus the Base64 of the UTF-8 RelativePath, so
        /// ConverterUtils.ConvertIdToPath turns it back into the path.
        /// </summary>
        public string Id { get; set; }
        public string Name { get; set; }
        public string WorkspacePath { get; set; }
        public string RelativePath { get; set; }
        /// <summary>
        /// Milliseconds since the Unix epoch.
        /// </summary>
        public long LastModifiedDate { get; set; }
        public bool IsFolder { get; set; }
        public bool IsInWorkspace { get; set; }
        public bool IsOnServer { get; set; }
        public JSLockStatus LockStatus { get; set; }
        public IDictionary<string, JSPropertyValue> Properties { get; set; }
        public string Thumbnail { get; set; }
    }
}
