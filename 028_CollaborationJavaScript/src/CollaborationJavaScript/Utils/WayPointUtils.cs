/*
 * Parses a JSON object with "name" and optional "attributes" into an AdpWaypoint without throwing.
 * Any problem is reported through errorMsg, and a waypoint, possibly partly filled, is always
 * returned.
 */
using System;
using System.Linq.Expressions;

using CollaborationUtils;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using static System.FormattableString;
namespace CollaborationJavaScript.Utils
{
    public static class WayPointUtils
    {
        public static AdpWaypoint Parse(string json, out string errorMsg)
        {
            errorMsg = "";
            // The waypoint starts with an empty name, so the caller gets an object even when
            // parsing fails at once.
            AdpWaypoint returnPoint = new AdpWaypoint("");
            try
            {
                JObject jsonObject = JObject.Parse(json);
                returnPoint.Name = (string)jsonObject["name"];
                // A missing name only records an error, and attributes are still read. A later
                // exception's message replaces this text.
                if (returnPoint.Name == null || returnPoint.Name.Length == 0)
                {
                    errorMsg = "Waypoint name is missing";
                }

                string att = "attributes";
                if (jsonObject[att] != null)
                {
                    foreach (JProperty attrib in jsonObject[att].Children<JProperty>())
                    {
                        // Each property of the "attributes" object is added by its name, with its
                        // value converted to a string.
                        returnPoint.addAttribute(attrib.Name, attrib.Value.ToObject<string>());
                    }
                }

            }
            catch (Exception e)
            {
                errorMsg = e.Message;
            }

            return returnPoint;
        }


    }
}
