using System;
using System.Text;
using System.Xml;
using System.IO;

namespace VRSInstallUtil
{
    /// <summary>
    /// Contains static methods to simplify XML manipulation.
    /// </summary>
    class XmlUtil
    {
        /// <summary>
        /// Creates a XmlNamespaceManager instance for the document provided.
        /// </summary>
        /// <param name="oDoc">Xml document</param>
        /// <param name="prefix">Document namespace prefix eg dns for XmlDocument.
        /// 		XmlDocument profileDoc = GetProfileDocument(strProfileXmlFilePath);
        /// 		XmlNamespaceManager xmlMgr = CreateXmlNamespaceManager(profileDoc, "dns");
        /// 		string strXPath = "//dns:Password";
        /// </param>
        /// <returns>XmlNamespaceManager instance.</returns>
        public static XmlNamespaceManager CreateXmlNamespaceManager(XmlDocument oDoc, string prefix)
        {
            if (oDoc == null)
            {
                throw new ArgumentNullException("oDoc");
            }
            if (string.IsNullOrEmpty(prefix))
            {
                throw new ArgumentNullException("prefix");
            }
            // The manager shares the document's name table so prefix lookups match the names
            // already interned by the document.
            XmlNamespaceManager oNsMgr = new XmlNamespaceManager(oDoc.NameTable);

            // The prefix is bound to the root element's namespace, so an XPath such as
            // "//dns:Password" matches elements in a default namespace. The root element must
            // exist or this line throws.
            oNsMgr.AddNamespace(prefix.Trim(), oDoc.DocumentElement.NamespaceURI);

            return oNsMgr;
        }

        /// <summary>
        /// Finds the XmlNode specified by the xmlNode and strNodeName.
        /// </summary>
        /// <param name="xmlNode">XmlNode to search for child nodes.</param>
        /// <param name="strNodeName">Child node name to find.</param>
        /// <param name="bCreateIfNotFound">Create child node if strNodeName is not found if true.</param>
        /// <returns>Child node found or created from xmlNode and strNodeName.</returns>
        public static XmlNode FindChildElementNode(XmlNode xmlNode, string strNodeName, bool bCreateIfNotFound)
        {
            if (xmlNode == null)
                throw new ArgumentNullException("xmlNode");
            if (string.IsNullOrEmpty(strNodeName))
                throw new ArgumentNullException("strNodeName");

            XmlNode oChildNode = null;

            if (xmlNode.HasChildNodes == true)
            {
                foreach (System.Xml.XmlNode oNode in xmlNode.ChildNodes)
                {
                    // Matching is case-insensitive on the qualified name, and the first match in
                    // document order wins when duplicates exist.
                    if (string.Equals(strNodeName, oNode.Name, StringComparison.OrdinalIgnoreCase) == true)
                    {
                        oChildNode = oNode;
                        break;
                    }
                }
            }

            if (oChildNode == null && bCreateIfNotFound == true)
            {
                XmlDocument oDoc = xmlNode.OwnerDocument;
                // The new element takes the parent's namespace URI, so it joins a default
                // namespace instead of being written with an empty xmlns.
                oChildNode = oDoc.CreateNode(XmlNodeType.Element, strNodeName, xmlNode.NamespaceURI);
                // Setting empty inner XML makes a freshly created element stay empty.
                oChildNode.InnerXml = "";
                xmlNode.AppendChild(oChildNode);
            }

            return oChildNode;
        }

        /// <summary>
        /// Rpovides a method to find a child XmlAttribute node of the specified XmlNode. It will optionally create the child node if it is not found.
        /// </summary>
        /// <param name="xmlNode">Node to find attribute node for.</param>
        /// <param name="strAttributeName">Attribute name of child node to to find.</param>
        /// <param name="bCreateIfNotFound">Create attribute node if true and it is not found.</param>
        /// <returns>XmlNode represenatation of child XmlAttribute node.</returns>
        public static XmlNode FindChildAttributeNode(XmlNode xmlNode, string strAttributeName, bool bCreateIfNotFound)
        {
            if(xmlNode == null)
                throw new ArgumentNullException("xmlNode");
            if (string.IsNullOrEmpty(strAttributeName))
                throw new ArgumentNullException("strAttributeName");

            // Null is returned when nothing matches and creation is not requested.
            XmlAttribute oAttribute = null;

            // Attributes is null for node types other than elements, so such nodes fall through to
            // the create step.
            if (xmlNode.Attributes != null)
            {
                foreach (XmlAttribute oAttr in xmlNode.Attributes)
                {
                    if (string.Equals(strAttributeName, oAttr.Name, StringComparison.OrdinalIgnoreCase) == true)
                    {
                        oAttribute = oAttr;
                        break;
                    }
                }
            }
            if (oAttribute == null && bCreateIfNotFound == true)
            {
                XmlDocument oDoc = xmlNode.OwnerDocument;
                // The attribute is created with no namespace. With creation requested on a node
                // whose Attributes is null, the Append call below throws.
                oAttribute = oDoc.CreateAttribute(strAttributeName);
                oAttribute.Value = "";
                xmlNode.Attributes.Append(oAttribute);
            }

            return oAttribute;
        }

        /// <summary>
        /// Provides a way to find child attribute node of a XmlNode by its attribute name.
        /// </summary>
        /// <param name="xmlAttributes">Attributes to search.</param>
        /// <param name="strName">Attribute name to find.</param>
        /// <returns>Attribute Name and Value pair.</returns>
        public static XmlAttribute FindAttributeByName(XmlAttribute[] xmlAttributes, string strName)
        {
            if (xmlAttributes == null)
                return null;

            foreach (XmlAttribute o in xmlAttributes)
            {
                // Matching ignores case here, unlike ModifyAttributeValue, so a name found by this
                // method may not be updated by that one. A null strName matches nothing.
                if (string.Equals(strName, o.Name, StringComparison.OrdinalIgnoreCase) == true)
                {
                    return o;
                }
            }
            return null;
        }

        /// <summary>
        /// Modifies the value of the Xml Attribute Name and Value passed.
        /// </summary>
        /// <param name="xmlAttributes">Xml attribute array.</param>
        /// <param name="strName">Attribute name/key to find and update.</param>
        /// <param name="strValue">Attribute value to update.</param>
        /// <returns>True if the attribute is found and updated.</returns>
        public static bool ModifyAttributeValue(ref XmlAttribute[] xmlAttributes, string strName, string strValue)
        {
            bool bRet = false;

            if (xmlAttributes != null)
            {
                foreach (XmlAttribute oAttr in xmlAttributes)
                {
                    // This comparison is ordinal and case-sensitive, and only the first matching
                    // attribute is updated.
                    if (string.Equals(strName, oAttr.Name) == true)
                    {
                        oAttr.Value = strValue;
                        bRet = true;
                        break;
                    }
                }
            }
            return bRet;
        }

        /// <summary>
        /// Saves the profile XML document to the specified path.
        /// </summary>
        /// <param name="oDoc">Profile XML Document to be saved.</param>
        /// <param name="strFileName">Xml file in which to save oDoc.</param>
        public static void SaveXmlDocumentToFile(XmlDocument oDoc, string strFileName)
        {
            if (oDoc == null)
                throw new ArgumentNullException("oDoc");
            // A name made only of whitespace is rejected as well as null or empty.
            if (string.IsNullOrEmpty(strFileName) || string.Equals(strFileName.Trim(), "") == true)
                throw new ArgumentNullException("strFileName");

            // Make sure the directgoy exists.
            FileInfo oFileInfo = new FileInfo(strFileName);

            // Missing parent folders are created first, because XmlWriter.Create does not create
            // directories.
            if (oFileInfo.Directory.Exists == false)
            {
                Directory.CreateDirectory(oFileInfo.Directory.FullName);
            }

            // Saving the document to a file overwrites it if already exists.

            XmlWriterSettings oSettings = new XmlWriterSettings();

            oSettings.Indent = true;
            oSettings.OmitXmlDeclaration = true;
            oSettings.NewLineOnAttributes = false;
            oSettings.Encoding = Encoding.UTF8;
            // This later assignment wins, so the declaration is written and it names UTF-8 from
            // the encoding above.
            oSettings.OmitXmlDeclaration = false;
            // The using block flushes and closes the file even when Save throws, so the handle is
            // never left open.
            using (XmlWriter oWriter = XmlWriter.Create(strFileName, oSettings))
            {
                oDoc.Save(oWriter);
            }
        }
    }
}
