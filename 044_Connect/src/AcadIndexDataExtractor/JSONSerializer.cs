/*
 * Turns AutoCAD indexing data into indented JSON text written to a TextWriter. JSONSerializer
 * walks deep-index objects or file data and builds a tree of JSONObject instances that hold
 * JSONProperty name/value pairs. Along the way, JSONProperties sorts raw index properties into
 * typed groups such as strings, longs, doubles and positions. Nothing is written until the
 * finished root JSONObject is serialized, which recurses through nested objects and sequences with
 * a growing indent level. Values are handled by their runtime type, so strings, numbers, dates and
 * bitmaps each get their own JSON form.
 */
using System;

namespace AcadIndexDataExtractor;

/// <summary>
/// One name/value pair of a JSON object; the value stays an untyped object and is formatted only
/// when Serialize runs.
/// </summary>
public class JSONProperty
        {
            private string m_Name;
            private object m_Value;
            /// <summary>
            /// Set only when a null value is met, to the placeholder text that is then written in
            /// its place.
            /// </summary>
            private string m_NullValue;
            private JSONProperty()
            {
            }

            public JSONProperty(string propName, object propValue)
            {
                m_Name = propName;
                m_Value = propValue;
            }

            /// <summary>
            /// Writes the escaped, quoted name, a colon, then the value; the indent level is passed
            /// through so nested objects can lay themselves out.
            /// </summary>
            public void Serialize(System.IO.TextWriter rWriter, int numTabs)
            {
                rWriter.Write("\"" + JSONEncode(m_Name) + "\"");
                rWriter.Write(":");
                SerializePropertyValue(m_Value, rWriter, numTabs);
            }

            /// <summary>
            /// Picks the JSON form by runtime type, in this order: placeholder for null, nested
            /// object, sequence, number or bool, date, bitmap, and finally quoted ToString text for
            /// anything else. It is public and recursive, so array elements go through the same
            /// rules.
            /// </summary>
            public void SerializePropertyValue(object value, System.IO.TextWriter rWriter, int numTabs)
            {
                // Null is not emitted as JSON null: it becomes the quoted string __NULL__ by way
                // of the final branch.
                if (value == null)
                {
                    m_NullValue = "__NULL__";
                    value = m_NullValue;
                }

                // Nested objects are indented one level deeper than the property that holds them.
                if (value is JSONObject)
                {
                    ((JSONObject)value).Serialize(rWriter, numTabs + 1);
                }
                else if (value is System.Collections.Generic.IEnumerable<object>)
                {
                    // Reached by List<JSONObject> and object[] through interface covariance. A
                    // string is IEnumerable<char>, not IEnumerable<object>, so it skips this
                    // branch and stays a quoted string; arrays of value types such as int[] are
                    // not covariant either and fall through to ToString.
                    var generic = value as System.Collections.Generic.IEnumerable<object>;

                    rWriter.Write("[");
                    // A comma goes before every element but the first, so two elements give [a,b]
                    // with no trailing comma and an empty sequence writes [].
                    bool firstTime = true;
                    foreach (var o in generic)
                    {
                        if (!firstTime)
                        {
                            rWriter.Write(",");
                        }
                        firstTime = false;
                        // Elements keep the caller's indent; any JSONObject element then adds its
                        // own extra level.
                        SerializePropertyValue(o, rWriter, numTabs);
                    }
                    rWriter.Write("]");
                }
                else if (value is Int32 ||
                         value is double ||
                         value is float ||
                         value is long ||
                         value is bool)
                {
                    // Invariant culture keeps a dot as the decimal separator, so 2.5 never becomes
                    // 2,5; ToLower turns the bool text True into the JSON literal true.
                    rWriter.Write(System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture).ToLower());
                }
                else if (value is DateTime)
                {
                    DateTime dt = (DateTime)value;
                    // The thread culture is switched to invariant for the date formatting and put
                    // back afterwards.
                    System.Globalization.CultureInfo oldCI = System.Threading.Thread.CurrentThread.CurrentCulture;
                    System.Threading.Thread.CurrentThread.CurrentCulture =
                        System.Globalization.CultureInfo.InvariantCulture;
                    {
                        // The sortable pattern s gives year-month-day, a T, then
                        // hour:minute:second, with no time zone and no fractional seconds.
                        rWriter.Write("\"" + dt.ToString("s") + "\"");
                    }
                    System.Threading.Thread.CurrentThread.CurrentCulture = oldCI;
                }
                else if (value is System.Drawing.Bitmap)
                {
                    // The bitmap is first saved as BMP-format bytes by Utility.ExtractBitmap.
                    byte[] bitMapData = Connect.Extraction.Extractors.AutoCADExtractor.Utility.ExtractBitmap((System.Drawing.Bitmap)value);
                    // The image bytes are written as a Base64 string.
                    rWriter.Write("\"" + JSONEncode(System.Convert.ToBase64String(bitMapData)) + "\"");
                }
                else
                {
                    // Anything else, including strings and enums, is written as escaped, quoted
                    // text.
                    rWriter.Write("\"" + JSONEncode(value.ToString()) + "\"");
                }
            }

            public bool IsNameEmpty()
            {
                return (string.IsNullOrEmpty(m_Name));
            }

            public bool IsValueNull()
            {
                return m_Value == null;
            }

            /// <summary>
            /// Backslash is replaced first; doing it later would double the backslashes that the
            /// other replacements add. For example, the text a"b comes out as a\"b, and a/b as
            /// a\/b.
            /// </summary>
            private string JSONEncode(string sInValue)
            {
                return sInValue.Replace("\\", "\\\\")
                    .Replace("\"", "\\\"")
                    .Replace("/", "\\/")
                    .Replace("\n", "\\n")
                    .Replace("\r", "\\r")
                    .Replace("\t", "\\t");
            }
        }
        
        /// <summary>
        /// Ordered list of properties written as one JSON object; properties come out in the order
        /// they were added, and duplicate names are not checked.
        /// </summary>
        public class JSONObject
        {
            private System.Collections.Generic.List<JSONProperty> m_JSONObjectProperties =
                new System.Collections.Generic.List<JSONProperty>();


            /// <summary>
            /// When true, this object is written on one line with no indentation; nested objects
            /// read their own flag.
            /// </summary>
            public bool NoNewLines { get; set; } = false;

            public void AddProperty(JSONProperty p)
            {
                m_JSONObjectProperties.Add(p);
            }

            /// <summary>
            /// numTabs is the indent level, and each level is three spaces.
            /// </summary>
            public void Serialize(System.IO.TextWriter rWriter, int numTabs)
            {
                // A nested object (numTabs above zero) starts on a fresh line after its property's
                // colon; the root at level zero does not.
                if (numTabs != 0 && !NoNewLines)
                {
                    rWriter.WriteLine();
                }

                if (!NoNewLines)
                {
                    WriteTabs(rWriter, numTabs);
                    rWriter.WriteLine("{");
                }
                else
                {
                    rWriter.Write("{");
                }

                bool bFirstTime = true;
                foreach (var p in m_JSONObjectProperties)
                {
                    // The separator comes before every property except the first, and each
                    // property then goes on its own indented line.
                    if (!bFirstTime)
                    {
                        rWriter.Write(",");
                        if (!NoNewLines)
                        {
                            rWriter.WriteLine();
                        }
                    }

                    if (!NoNewLines)
                    {
                        WriteTabs(rWriter, numTabs);
                    }

                    // Properties sit at the same indent as the braces; their nested values go one
                    // level deeper.
                    p.Serialize(rWriter, numTabs);
                    bFirstTime = false;
                }

                // The closing brace goes on its own line at the opening brace's indent, and no
                // newline follows it, so the caller's comma or bracket continues on that line.
                if (!NoNewLines)
                {
                    rWriter.WriteLine();
                    WriteTabs(rWriter, numTabs);
                }

                rWriter.Write("}");
            }

            private void WriteTabs(System.IO.TextWriter rWriter, int numTabs)
            {
                for (int ii = 0; ii < numTabs; ii++)
                {
                    rWriter.Write("   ");
                }
            }
        }

    /// <summary>
    /// Collects index properties into nine typed groups and turns the non-empty groups into a
    /// single JSON object, one array per group.
    /// </summary>
    public class JSONProperties
    {
        protected System.Collections.Generic.List<JSONObject> m_stringPropertiesList =
            new System.Collections.Generic.List<JSONObject>();
        protected System.Collections.Generic.List<JSONObject> m_literalStringsPropertiesList =
            new System.Collections.Generic.List<JSONObject>();
        protected System.Collections.Generic.List<JSONObject> m_localizableStringsPropertiesList =
            new System.Collections.Generic.List<JSONObject>();
        protected System.Collections.Generic.List<JSONObject> m_booleansPropertiesList =
            new System.Collections.Generic.List<JSONObject>();
        protected System.Collections.Generic.List<JSONObject> m_longsPropertiesList =
            new System.Collections.Generic.List<JSONObject>();
        protected System.Collections.Generic.List<JSONObject> m_doublesPropertiesList =
            new System.Collections.Generic.List<JSONObject>();
        protected System.Collections.Generic.List<JSONObject> m_dateTimesPropertiesList =
            new System.Collections.Generic.List<JSONObject>();
        protected System.Collections.Generic.List<JSONObject> m_geoLocationsPropertiesList =
            new System.Collections.Generic.List<JSONObject>();
        protected System.Collections.Generic.List<JSONObject> m_positionsPropertiesList =
            new System.Collections.Generic.List<JSONObject>();

        public JSONProperties()
        {
 
        }
        
        /// <summary>
        /// Routes one property to a group. The value type is tested before the display name, so a
        /// Position or Location holding a number, bool or date lands in that numeric, boolean or
        /// date group instead.
        /// </summary>
        public void AddProperty(Autodesk.AutoCAD.DwgIndx.Property p)
        {
            JSONObject jsonProp = null;
            // Both int and long values go to the longs group.
            if (p.Value is long || p.Value is int)
            {
                jsonProp = GetJsonPropFromProperty(p);
                m_longsPropertiesList.Add(jsonProp);
            }
            else if (p.Value is double)
            {
                jsonProp = GetJsonPropFromProperty(p);
                m_doublesPropertiesList.Add(jsonProp);
            }
            else if (p.Value is bool)
            {
                jsonProp = GetJsonPropFromProperty(p);
                m_booleansPropertiesList.Add(jsonProp);
            }

            else if (p.Value is DateTime)
            {
                jsonProp = GetJsonPropFromProperty(p);
                m_dateTimesPropertiesList.Add(jsonProp);
            }
            else if (p.DisplayName == "Position")
            {
                jsonProp = GetJsonPropFromProperty(p);
                m_positionsPropertiesList.Add(jsonProp);
            }
            else if (p.DisplayName == "Location")
            {
                // Location properties whose text is empty are dropped.
                string propVal = p.Value.ToString();
                if (propVal != System.String.Empty)
                {
                    jsonProp = GetJsonPropFromProperty(p);
                    m_geoLocationsPropertiesList.Add(jsonProp);
                }
            }
            else
            {
                // Any other value is treated as text, and empty text is dropped. Localized wins
                // over literal when both flags are set; with neither flag the property goes to
                // plain strings.
                bool isLiteral = p.PropProperties.IsLiteral();
                bool isLocalized = p.PropProperties.IsLocalized();
                string propVal = p.Value.ToString();
                if (propVal != System.String.Empty)
                {
                    jsonProp = GetJsonPropFromProperty(p);

                    if (isLocalized)
                    {
                        m_localizableStringsPropertiesList.Add(jsonProp);
                    }
                    else if (isLiteral)
                    {
                        m_literalStringsPropertiesList.Add(jsonProp);
                    }
                    else
                    {
                        m_stringPropertiesList.Add(jsonProp);
                    }
                }
            }
        }
        
        /// <summary>
        /// Key order in the result is fixed: strings, literalStrings, localizableStrings, booleans,
        /// longs, doubles, dateTimes, geoLocations, positions. An empty group writes no key, so an
        /// instance with no properties yields an object with no members.
        /// </summary>
        public JSONObject GetProperties()
        {
            JSONObject propertiesJSONObject = new JSONObject();
            // Add the string properties.
            if (m_stringPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(new JSONProperty("strings", m_stringPropertiesList));
            }

            if (m_literalStringsPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(new JSONProperty("literalStrings", m_literalStringsPropertiesList));
            }

            if (m_localizableStringsPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(
                    new JSONProperty("localizableStrings", m_localizableStringsPropertiesList));
            }

            if (m_booleansPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(new JSONProperty("booleans", m_booleansPropertiesList));
            }

            if (m_longsPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(new JSONProperty("longs", m_longsPropertiesList));
            }

            if (m_doublesPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(new JSONProperty("doubles", m_doublesPropertiesList));
            }

            if (m_dateTimesPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(new JSONProperty("dateTimes", m_dateTimesPropertiesList));
            }

            if (m_geoLocationsPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(new JSONProperty("geoLocations", m_geoLocationsPropertiesList));
            }

            if (m_positionsPropertiesList.Count > 0)
            {
                propertiesJSONObject.AddProperty(new JSONProperty("positions", m_positionsPropertiesList));
            }

            return propertiesJSONObject;
        }

        /// <summary>
        /// Each entry is a small object with a fixed dwg context, the display name and the value.
        /// </summary>
        private JSONObject GetJsonPropFromProperty(Autodesk.AutoCAD.DwgIndx.Property p)
        {
            JSONObject jsonObject = new JSONObject();
            jsonObject.AddProperty(new JSONProperty("propertyContext", "dwg"));
            jsonObject.AddProperty(new JSONProperty("fieldName", p.DisplayName));
            // The value is wrapped in a one-element object array, so it always serializes as a
            // JSON array; for example, 42 becomes [42].
            jsonObject.AddProperty(new JSONProperty("value", new[] { p.Value }));
            return jsonObject;
        }
    }
    
    public class JSONSerializer
    {
        public JSONSerializer()
        {
        }

        /// <summary>
        /// Writes one root object: a schema version of 1, the version string from Utils, then an
        /// elements array with one entry per input item, in input order.
        /// </summary>
        public void SerializeDeepIndex(System.IO.TextWriter rWriter, Autodesk.AutoCAD.DwgIndx.DeepIndexObjectData[] data)
        {
            JSONObject rootElement = new JSONObject();

            System.Collections.Generic.List<JSONObject> jsonDeepIndex = new System.Collections.Generic.List<JSONObject>();
            foreach (var d in data)
            {
                var jsonElement = GetJSONRepresentationFromDeepIndex(d);
                jsonDeepIndex.Add(jsonElement);
            }

            rootElement.AddProperty(new JSONProperty("indexingSchemaVersion", 1));
            rootElement.AddProperty(new JSONProperty("indexingDwgVersion", Autodesk.AutoCAD.DwgIndx.Utils.GetVersionString()));
            rootElement.AddProperty(new JSONProperty("elements", jsonDeepIndex));
            rootElement.Serialize(rWriter, 0);
        }

        /// <summary>
        /// Builds {elementId, content} for one object, where content carries the language, text,
        /// name and grouped properties.
        /// </summary>
        private JSONObject GetJSONRepresentationFromDeepIndex(Autodesk.AutoCAD.DwgIndx.DeepIndexObjectData deepIdxObj)
        {
            JSONObject jsonElement = new JSONObject();
            jsonElement.AddProperty(new JSONProperty("elementId", deepIdxObj.ApplicationData));

            JSONObject jsonContent = new JSONObject();
            jsonContent.AddProperty(new JSONProperty("contentLanguage", deepIdxObj.ContentLanguage));
            jsonContent.AddProperty(new JSONProperty("textContent", deepIdxObj.TextContent));
            jsonContent.AddProperty(new JSONProperty("name", deepIdxObj.Name));

            JSONProperties jsonProperties = new JSONProperties();

            // Adding the "type" property.
            Autodesk.AutoCAD.DwgIndx.Property typeProperty = new Autodesk.AutoCAD.DwgIndx.Property();
            // The object type name is fed through the normal grouping as a synthetic property
            // named type. It is marked literal so it goes to the literal group rather than plain
            // strings, unless it is flagged localized or its text is empty.
            typeProperty.Value = deepIdxObj.ObjectTypeSystemName;
            typeProperty.DisplayName = "type";
            Autodesk.AutoCAD.DwgIndx.IndexPropertyProperties typeProperties = new Autodesk.AutoCAD.DwgIndx.IndexPropertyProperties();
            typeProperties.SetLiteral(true);
            typeProperty.PropProperties = typeProperties;

            // Added before the object's own properties, so it leads its group.
            jsonProperties.AddProperty(typeProperty);

            foreach (var p in deepIdxObj.Properties)
            {
                jsonProperties.AddProperty(p);
            }

            jsonContent.AddProperty(
                new JSONProperty("properties", jsonProperties.GetProperties()));

            jsonElement.AddProperty(new JSONProperty("content", jsonContent));
            return (jsonElement);
        }
        
        /// <summary>
        /// Builds the per-file document. Unlike the deep-index path, the Location property is taken
        /// out of the grouped properties and, if it parses, written as a top-level
        /// primaryGeoLocation.
        /// </summary>
        private JSONObject GetJSONRepresentationFromFileData(Autodesk.AutoCAD.DwgIndx.FileData fd)
        {
            JSONObject jsonContent = new JSONObject();
            jsonContent.AddProperty(new JSONProperty("contentLanguage", "enu"));
            jsonContent.AddProperty(new JSONProperty("textContent", "")); // server side needs to understand this cannot be null
            string sName = "";
            // Only the file-name part of the path is kept; an empty path leaves the name empty.
            if (fd.Path.Length > 0)
            {
                sName = System.IO.Path.GetFileName(fd.Path);
            }
            jsonContent.AddProperty(new JSONProperty("name", sName));

            // Need to grab the geo location, and remove it from passed in properties, since
            // that is placed at the index level ...
            JSONProperties jsonProperties = new JSONProperties();
            // 1000 marks no location: primaryGeoLocation is written only once both latitude and
            // longitude have been overwritten by parsed values below 1000.
            double lat = 1000.0;
            double lon = 1000.0;
            double alt = 0.0;

            // Reading element 0 here requires at least one property; an empty array throws.
            Autodesk.AutoCAD.DwgIndx.Property p = fd.Properties[0];
            for (int ii = 0; ii < fd.Properties.Length; ii++)
            {
                p = fd.Properties[ii];

                // Location is never added to the groups, whether or not it parses, because of the
                // continue below.
                if (p.DisplayName == "Location")
                {
                    string propVal = p.Value.ToString();
                    // Empty text and this one exact coordinate string are both treated as no
                    // location.
                    if (propVal != System.String.Empty && propVal != "37.795,-122.394,0")
                    {
                        try
                        {
                            // Expects latitude,longitude,altitude in invariant format; for
                            // example, 12.5,45.25,3 gives lat 12.5, lon 45.25 and alt 3.
                            string[] fields = propVal.Split(new char[] { ',' });
                            lat = System.Convert.ToDouble(fields[0], System.Globalization.CultureInfo.InvariantCulture);
                            lon = System.Convert.ToDouble(fields[1], System.Globalization.CultureInfo.InvariantCulture);
                            alt = System.Convert.ToDouble(fields[2], System.Globalization.CultureInfo.InvariantCulture);
                        }
                        catch (System.FormatException)
                        {
                            // On unparsable text, this entry is set to null in the caller's
                            // Properties array.
                            System.Array.Clear(fd.Properties, ii, 1);
                        }
                        
                    }
                    continue;
                }
                jsonProperties.AddProperty(p);            
            }

            JSONObject jsonFile = new JSONObject();
            jsonFile.AddProperty(new JSONProperty("indexingSchemaVersion", 1));
            jsonFile.AddProperty(new JSONProperty("indexingDwgVersion", Autodesk.AutoCAD.DwgIndx.Utils.GetVersionString()));
            // Geo data goes at file level, beside the content.
            if (lat < 1000 && lon < 1000)
            {
                JSONObject jsonGeo = new JSONObject();
                jsonGeo.AddProperty(new JSONProperty("lat", lat));
                jsonGeo.AddProperty(new JSONProperty("lon", lon));
                jsonGeo.AddProperty(new JSONProperty("altitudeMeters", alt));
                jsonFile.AddProperty(new JSONProperty("primaryGeoLocation", jsonGeo));
            }
            jsonContent.AddProperty(
                new JSONProperty("properties", jsonProperties.GetProperties()));

            jsonFile.AddProperty(new JSONProperty("content", jsonContent));
            return (jsonFile);
        }

        /// <summary>
        /// Writes the per-file document built above as the root object at indent level zero.
        /// </summary>
        public void SerializeFileData(System.IO.TextWriter rWriter, Autodesk.AutoCAD.DwgIndx.FileData data)
        {
            JSONObject json = GetJSONRepresentationFromFileData(data);
            json.Serialize(rWriter, 0);
        }

    }
