using Autodesk.DesktopConnector.API;
using CollaborationJavaScript.Models;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

namespace CollaborationJavaScript.Utils
{
    public static class ExtensionUtils
    {
        private static readonly DateTime UnixEpoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        /// <summary>
        /// Converts DateTime to Unix Timestamp.
        /// </summary>
        public static long ToUnixTimestampInMilliseconds(this DateTime datetime)
        {
            // Subtraction ignores Kind, so a Local or Unspecified value is counted as if it were
            // UTC. For example, 1970-01-02 00:00 gives 86400000, and earlier dates give negative
            // numbers, which is why callers map MinValue to 0 themselves.
            var timeSpan = datetime - UnixEpoch;
            return (long)timeSpan.TotalMilliseconds;
        }

        /// <summary>
        /// Converts DC.Item to data object that JavaScript can understand
        /// </summary>
        public static JSItem ToJSObject(this Item item)
        {
            // The id is built from RelativePath, so ConvertIdToPath returns the relative path, not
            // the workspace path. LockStatus, Properties and Thumbnail are left null here.
            return new JSItem
            {
                Id = ConverterUtils.ConvertPathToId(item.RelativePath),
                Name = item.Name,
                WorkspacePath = item.WorkspacePath,
                RelativePath = item.RelativePath,
                LastModifiedDate = item.LastModifiedDate.ToUnixTimestampInMilliseconds(),
                IsFolder = item.IsFolder,
                IsInWorkspace = item.IsInWorkspace,
                IsOnServer = item.IsOnServer,
            };
        }

        /// <summary>
        /// Converts DC.LockStatus to data object that JavaScript can understand
        /// </summary>
        public static JSLockStatus ToJSObject(this LockStatus item, string urnId)
        {
            // A lock time of 0 with empty display text tells the page no lock time was set.
            long lockTimeValue = 0;
            string lockDisplayValue = "";

            // Note that LockTime can be MinValue if it is not set
            if (item.LockTime != DateTime.MinValue)
            {
                lockTimeValue = item.LockTime.ToUnixTimestampInMilliseconds();
                lockDisplayValue = ConverterUtils.DateTimeString(item.LockTime);
            }

            return new JSLockStatus()
            {
                Id = urnId,
                LockOwner = item.LockOwner,
                LockTime = lockTimeValue,
                LockTimeDisplayText = lockDisplayValue,
                State = item.State.ToString()
            };
        }

        /// <summary>
        /// Converts IEnumerable of Items to data objects that JavaScript can understand
        /// </summary>
        public static IEnumerable<JSItem> ToJSObjects(this IEnumerable<Item> items)
        {
            // The conversion is deferred and runs again each time the result is enumerated.
            return items.Select(s => s.ToJSObject());
        }


        /// <summary>
        /// Converts IEnumerable of DC.PropertyValue to data objects that JavaScript can understand
        /// </summary>
        public static IDictionary<string, JSPropertyValue> ToJSObjects(this IEnumerable<PropertyValue> propertyValues)
        {
            // Property definition ids become keys. A duplicate id throws ArgumentException and a
            // null id throws ArgumentNullException.
            return propertyValues.ToDictionary(k => k.PropertyDefinitionId, v => v.ToJSObject());
        }

        /// <summary>
        /// Converts DC.PropertyDefinition to data object that JavaScript can understand
        /// </summary>
        public static JSPropertyDefinition ToJSObject(this PropertyDefinition propertyDefinition)
        {
            return new JSPropertyDefinition
            {
                Id = propertyDefinition.Id,
                DisplayName = propertyDefinition.DisplayName,
                DisplayDataType = propertyDefinition.DisplayDataType.ToString(),
                ValueDataType = propertyDefinition.ValueDataType.ToString(),
                FormatString = propertyDefinition.FormatString,
            };
        }

        /// <summary>
        /// Converts JSWebInfo to data object that JavaScript can understand
        /// </summary>
        public static JSWebInfo ToJSObject(this JSWebInfo webInfo)
        {
            // The source ProcessId overwrites the one the constructor sets.
            return new JSWebInfo
            {
                EndPoint = webInfo.EndPoint,
                Token = webInfo.Token,
                ProcessId = webInfo.ProcessId,
            };
        }

        /// <summary>
        /// Converts DC.PropertyValue to data object that JavaScript can understand
        /// </summary>
        public static JSPropertyValue ToJSObject(this PropertyValue propertyValue)
        {
            var jsObject = new JSPropertyValue();
            // Dates become epoch milliseconds so the page gets a number. MinValue maps to 0 with
            // empty display text.
            if (propertyValue.Value is DateTime)
            {
                DateTime value = (DateTime)propertyValue.Value;
                jsObject.Value = value == DateTime.MinValue ? 0 : value.ToUnixTimestampInMilliseconds();
                jsObject.DisplayValue = ConverterUtils.DateTimeString(value);
            }
            else
            {
                jsObject.Value = propertyValue.Value;
                // When DisplayValue is null the raw value's text is used, and this is empty if Value
                // is also null.
                jsObject.DisplayValue = propertyValue.DisplayValue != null ? propertyValue.DisplayValue.ToString() : (jsObject.Value?.ToString() ?? "");
            }

            return jsObject;
        }

        /// <summary>
        /// Converts IEnumerable of PropertyDefinition to data objects that JavaScript can understand
        /// </summary>
        public static IEnumerable<JSPropertyDefinition> ToJSObjects(this IEnumerable<PropertyDefinition> propertyDefinitions)
        {
            return propertyDefinitions.Select(s => s.ToJSObject());
        }

        /// <summary>
        /// Converts anything to its serialized JSON data string
        /// </summary>
        public static string ToJSON<T>(this T items)
        {
            // Default settings give compact output, unlike the indented text from ToJSONResult.
            return JsonConvert.SerializeObject(items);
        }
    }
}
