/*
 * Compares two text files of comma-separated key and value lines and reports which keys were
 * added, removed or given a new value. PopulateNameValueCollection reads each file into a
 * NameValueCollection. Compare walks the base keys and then the reference keys against the other
 * table, and CPPgpCompareResult stores the differences and writes them as XML. The result is
 * created by the constructor and filled in place, so each Compare call adds to the same lists.
 */
using System.Collections.Specialized;
using System.Collections.Generic;
using System;
using System.IO;
using System.Text;
using System.Xml;


namespace Autodesk.AutoCAD.ADMigrator
{
    /// <summary>
    /// One key whose value differs: the base value as OldValue and the reference value as NewValue.
    /// </summary>
    public class CPPgpCompareModifyInfo
    { 
        public string Key;
        public string OldValue;
        public string NewValue;
        public CPPgpCompareModifyInfo(string key, string oldValue, string newValue)
        {
            this.Key = key;
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }
    }

    /// <summary>
    /// Use NameValueCollection to save the Pgp compare result
    /// </summary>
    public class CPPgpCompareResult : ICompareResult
    {
        private string m_basefile;
        private string m_reffile;
        /// <summary>
        /// NameValueCollection keys compare without letter case, and adding a key twice joins its
        /// values with commas under that one key.
        /// </summary>
        public NameValueCollection AddedValues = new System.Collections.Specialized.NameValueCollection();
        public NameValueCollection RemovedValues = new System.Collections.Specialized.NameValueCollection();
        public List<CPPgpCompareModifyInfo> ModifiedValues = new List<CPPgpCompareModifyInfo>();

        public CPPgpCompareResult(string baseFile, string refFile)
        {
            this.m_basefile = baseFile;
            this.m_reffile = refFile;
        }

        /// <summary>
        /// return true if all members are empty
        /// </summary>
        /// <returns></returns>
        public bool IsSame()
        {
            return (this.AddedValues.Count == 0 && this.RemovedValues.Count == 0 && this.ModifiedValues.Count == 0);
        }

        public XmlNode[] DumpXmlNodes(XmlDocument document)
        {
            XmlElement root = document.CreateElement("PGPCompareRoot");

            // File paths are lowercased before being written as attributes.
            root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "BaseFile", m_basefile.ToLower()));
            root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "RefFile", m_reffile.ToLower()));

            if (this.IsSame())
            {
                root.InnerText = "Same!";
            }
            else
            {
                // Each non-empty list gets its own section, one child per key with key and value
                // as attributes; empty lists write nothing.
                if (this.AddedValues.Count > 0)
                {
                    XmlNode added = document.CreateElement("AddedValues");
                    root.AppendChild(added);                    
                    foreach (string key in this.AddedValues.AllKeys)
                    {
                        string value = this.AddedValues[key];
                        XmlNode node = XmlUtility.CreateXmlNode(document, "AddedValue");
                        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "key", key));
                        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "value", value));
                        added.AppendChild(node);
                    }
                    
                }

                if (this.RemovedValues.Count > 0)
                {
                    XmlNode removed = document.CreateElement("RemovedFiles");
                    root.AppendChild(removed);
                    foreach (string key in this.RemovedValues.AllKeys)
                    {
                        string value = this.RemovedValues[key];
                        XmlNode node = XmlUtility.CreateXmlNode(document, "RemovedValue");
                        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "key", key));
                        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "value", value));
                        removed.AppendChild(node);
                    }
                    
                }

                if (this.ModifiedValues.Count > 0)
                {
                    XmlNode modified = document.CreateElement("ModifiedValues");
                    // Each modified key writes both values, the base one as Oldvalue and the
                    // reference one as Newvalue.
                    foreach (CPPgpCompareModifyInfo info in this.ModifiedValues)
                    {
                        XmlNode node = XmlUtility.CreateXmlNode(document, "ModifiedValue");
                        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "key", info.Key));
                        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Oldvalue", info.OldValue));
                        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Newvalue", info.NewValue));
                        modified.AppendChild(node);
                    }
                    root.AppendChild(modified);
                }
            }

            return (new XmlNode[] { root });
        }
    }

    public class CPPgpCompare : ICompare
    {
        /// <summary>
        /// Only stores the two paths; the files are read when Compare runs.
        /// </summary>
        public CPPgpCompare(string baseFile, string refFile)
        {
            m_basefile = baseFile;
            m_reffile = refFile;
            m_result = new CPPgpCompareResult(m_basefile, m_reffile);
        }

        public ICompareResult Compare()
        {
            Encoding baseEncoding, refEncoding;
            NameValueCollection baseValues = this.PopulateNameValueCollection(m_basefile, out baseEncoding);
            NameValueCollection refValues = this.PopulateNameValueCollection(m_reffile, out refEncoding);

            // A base key missing from the reference table is removed; present with a different
            // string it is modified. The string test is ordinal and case-sensitive, so "*Line" and
            // "*LINE" count as different.
            foreach (string key in baseValues.AllKeys)
            {
                string value = baseValues[key];
                if (refValues[key] == null)
                {
                    this.m_result.RemovedValues.Add(key, value);
                }
                else if (!refValues[key].Equals(value))
                {
                    this.m_result.ModifiedValues.Add(new CPPgpCompareModifyInfo(key, value, refValues[key]));
                }
            }

            // Keys present on both sides were handled above, so this pass only records keys found
            // only in the reference table.
            foreach (string key in refValues.AllKeys)
            {
                string svalue = refValues[key];
                if (baseValues[key] == null)
                {
                    this.m_result.AddedValues.Add(key, svalue);
                }
            }
            return this.m_result;
        }

        private System.Collections.Specialized.NameValueCollection PopulateNameValueCollection(string Filename, out Encoding streamEncoding)
        {
            NameValueCollection collection = new NameValueCollection();

            // set the encoding to default.  It is going to be overwritten with the setings based on the file content if it exists.
            streamEncoding = System.Text.Encoding.Default;
            StreamReader theFile;
            try
            {
                // A file that cannot be opened yields an empty table, so every key of the other
                // file then shows up as added or removed.
                theFile = new StreamReader(Filename, Encoding.Default);
            }
            catch
            {
                return collection;
            }
            char[] delimiters = { ',' };
            string line;
            string key = "" ;
            string value = "" ;
            int pos;
            int cnt = 0 ;
            while ((line = theFile.ReadLine()) != null)
            {
                line = line.Trim();
                // Lines starting with ";" and lines of two characters or fewer after trimming are
                // skipped.
                if (!line.StartsWith(";", StringComparison.Ordinal) && line.Length > 2)
                {
                    cnt = 0;
                    pos = 0;
                    // The first non-empty comma-separated token becomes the key and the second
                    // must start with "*" to become the value; a second token without the star, or
                    // any third token, stops the scan.
                    foreach (string d in line.Split(delimiters))
                    {
                        if (d == null)
                        {
                            break;
                        }
                        string s = d.Trim();
                        if (s != null && s.Length > 0 && !s.Equals(","))
                        {
                            cnt++;
                            if (cnt == 1)
                            {
                                key = s;
                            }
                            else if (cnt == 2 && s.StartsWith("*", StringComparison.Ordinal))
                            {
                                value = s;
                                pos = 1;
                            }
                            else
                            {
                                break;
                            }
                        }
                    }
                    // A line is kept only with exactly two tokens and a starred value: "L, *LINE"
                    // adds key L with value *LINE, while "L, LINE" or "A, *ARC, x" add nothing.
                    if (cnt == 2 && pos == 1)
                    {
                        collection.Add(key, value);
                    }
                }
            }
            // Encoding.Default is only the fallback; StreamReader switches encoding when the file
            // starts with a byte order mark, and the encoding in use is read here after the whole
            // file.
            streamEncoding = theFile.CurrentEncoding;
            theFile.Close();
            return collection;
        }

        string m_basefile;
        string m_reffile;
        CPPgpCompareResult m_result;
    }
}
