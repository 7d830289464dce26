/*
 * Loads a material browser state XML string into XmlDoc, then reads or replaces its Library
 * entries, each of which has a name and a file attribute. Parse must run before UserLibraries or
 * ClearUserLibraries, because both use XmlDoc.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace Autodesk.AutoCAD.CustomMigrator
{
    using StringCollection = System.Collections.Specialized.StringCollection;

    /// <summary>
    /// Represents a helper for MaterialBrowserState values.
    /// </summary>
    internal class MaterialBrowserStateParser
    {
        /// <summary>
        /// Gets the XML doc.
        /// </summary>
        /// <value>The XML doc.</value>
        public XmlDocument XmlDoc { get; private set; }

        /// <summary>
        /// Parses the specified material browser state.
        /// </summary>
        /// <param name="materialBrowserState">State of the material browser.</param>
        public void Parse(string materialBrowserState)
        {
            using (StreamWriter sw = new StreamWriter(new MemoryStream()))
            {
                sw.Write(materialBrowserState);
                sw.Flush();
                sw.BaseStream.Seek(0, SeekOrigin.Begin);

                XmlDocument xdoc = new XmlDocument();
                // LoadXml parses the string itself; malformed input throws here, and XmlDoc keeps
                // its earlier value.
                xdoc.LoadXml(materialBrowserState);
                this.XmlDoc = xdoc;
            }
        }

        /// <summary>
        /// Gets or sets the user libraries.
        /// </summary>
        /// <value>The user libraries.</value>
        public List<UserMatLibEntry> UserLibraries
        {
            get
            {
                List<UserMatLibEntry> userLibs = new List<UserMatLibEntry>();
                // The query matches Library elements under a Libraries element at any depth, so
                // <S><Libraries><Library name="A" file="a.lib"/></Libraries></S> yields one entry
                // named A. Each element needs both attributes, because a missing one gives null
                // and .Value then throws.
                XmlNodeList libs = this.XmlDoc.SelectNodes("//Libraries/Library");
                if (libs != null)
                {
                    foreach (var entry in libs)
                    {
                        XmlElement id = entry as XmlElement;
                        if (id != null)
                        {
                            UserMatLibEntry e = new UserMatLibEntry();
                            e.Name = id.Attributes["name"].Value;
                            e.Path = id.Attributes["file"].Value;

                            userLibs.Add(e);
                        }
                    }
                }

                return userLibs;
            }

            set
            {
                // Existing entries are removed first, so assigning null or an empty list leaves no
                // libraries.
                this.ClearUserLibraries();
                if (value == null || value.Count <= 0)
                    return;

                XmlElement root = this.XmlDoc.DocumentElement;
                // New entries go under a Libraries child of the root, which is created if it is
                // absent.
                XmlElement entriesElement = root["Libraries"];
                if (entriesElement == null)
                {
                    entriesElement = this.XmlDoc.CreateElement("Libraries");
                    root.AppendChild(entriesElement);
                }

                foreach (var entry in value)
                {
                    XmlElement element = this.XmlDoc.CreateElement("Library");
                    XmlAttribute attrName = this.XmlDoc.CreateAttribute("name");
                    XmlAttribute attrPath = this.XmlDoc.CreateAttribute("file");
                    attrName.Value = entry.Name;
                    attrPath.Value = entry.Path;
                    element.Attributes.Append(attrName);
                    element.Attributes.Append(attrPath);
                    entriesElement.AppendChild(element);
                }
            }
        }

        /// <summary>
        /// Clears the user libraries.
        /// </summary>
        public void ClearUserLibraries()
        {
            // Only the first Libraries element found is emptied, and RemoveAll drops its
            // attributes as well as its children.
            XmlNode node = this.XmlDoc.SelectSingleNode("//Libraries");
            if (node != null)
                node.RemoveAll();
        }
    }
}
