/*
 * Static helpers that encode paths as "dc-urn:" ids and decode them back. ToJSONResult wraps a
 * ReturnCode and its data in a small JSON envelope. The class also parses hex strings into bytes
 * and formats dates as local display text.
 */
using Autodesk.DesktopConnector.API;
using CollaborationJavaScript.Models;
using CollaborationUtils;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.IO.Compression;
using System.Linq;
using System.Text;

namespace CollaborationJavaScript.Utils
{
    public class ConverterUtils
    {
        private const string ID_PREFIX = "dc-urn:";
        private const string RETURN_CODE_KEY = "retCode";
        private const string RETURN_VALUE_KEY = "retValue";
        private const string RETURN_ERROR_STRING_KEY = "retErrorString";

        /// <summary>
        /// Encodes DC file path as URN string
        /// </summary>
        public static string ConvertPathToId(string path)
        {
            // Example: path "a" is byte 0x61, whose Base64 is "YQ==", giving "dc-urn:YQ==".
            return ID_PREFIX + Convert.ToBase64String(Encoding.UTF8.GetBytes(path));
        }

        /// <summary>
        /// Decodes URN string to path
        /// </summary>
        public static string ConvertIdToPath(string id)
        {
            // The check is ordinal, so case matters. An id without the prefix yields an empty
            // string rather than an exception, but text after the prefix that is not valid Base64
            // makes FromBase64String throw a FormatException.
            if (!id.StartsWith(ID_PREFIX, StringComparison.Ordinal))
            {
                return string.Empty;
            }

            return Encoding.UTF8.GetString(Convert.FromBase64String(id.Substring(ID_PREFIX.Length)));
        }

        /// <summary>
        /// Builds {"retCode": n, ...} with n as the enum's integer. The data goes under retValue
        /// only for Success and under retErrorString for every other code, e.g. (Success, "ok")
        /// gives retCode 0 and retValue "ok".
        /// </summary>
        public static string ToJSONResult(ReturnCode retCode, string data)
        {
            JToken jsonData = JToken.FromObject(data);
            JObject jsonResult = new JObject();
            jsonResult.Add(RETURN_CODE_KEY, (int) retCode);
            if (retCode == ReturnCode.Success)
            {
                jsonResult.Add(RETURN_VALUE_KEY, jsonData);
            }
            else
            {
                jsonResult.Add(RETURN_ERROR_STRING_KEY, jsonData);
            }

            return JsonConvert.SerializeObject(jsonResult, Formatting.Indented);
        }

        /// <summary>
        /// The token is serialized to text first and passed to the string overload, so the data
        /// arrives in the envelope as a JSON string that the receiver must parse again, not as a
        /// nested object.
        /// </summary>
        public static string ToJSONResult(ReturnCode retCode, JToken data)
        {
            string jsonData = JsonConvert.SerializeObject(data, Formatting.Indented);

            return ToJSONResult(retCode, jsonData);
        }

        /// <summary>
        /// Parses two hex digits at each even index: "0aFF" gives [0x0A, 0xFF]. An odd length makes
        /// the final Substring throw ArgumentOutOfRangeException.
        /// </summary>
        public static byte[] StringToByteArray(string hex) {
            return Enumerable.Range(0, hex.Length)
                             .Where(x => x % 2 == 0)
                             .Select(x => Convert.ToByte(hex.Substring(x, 2), 16))
                             .ToArray();
        }

        public static string DateTimeString(DateTime dt)
        {
            // MinValue is treated as unset and gives an empty string.
            if (dt == DateTime.MinValue)
            {
                return "";
            }
            else
            {
                // "F" is the current culture's full date and long time pattern, applied after
                // converting to local time.
                return dt.ToLocalTime().ToString("F");
            }
        }
    }
}
