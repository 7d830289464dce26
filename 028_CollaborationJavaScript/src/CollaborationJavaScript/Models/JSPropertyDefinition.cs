/*
 * A property definition in string form, where the conversion writes both data type enums as their
 * ToString names.
 */
using Autodesk.DesktopConnector.API;
using CollaborationJavaScript.Utils;
using Newtonsoft.Json;

namespace CollaborationJavaScript.Models
{
    public class JSPropertyDefinition
    {
        public string Id { get; set; }
        public string DisplayName { get; set; }
        public string DisplayDataType { get; set; }
        public string ValueDataType { get; set; }
        public string FormatString { get; set; }
    }
}
