/*
 * Creates elements and attributes owned by a given XmlDocument without attaching them anywhere.
 * Callers append the returned nodes themselves.
 */
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Autodesk.AutoCAD.ADMigrator
{
    class XmlUtility
    {
        /// <summary>
        /// Text is set only when it is neither null nor empty. Otherwise the element is returned
        /// with no text.
        /// </summary>
        internal static XmlNode CreateXmlNode(XmlDocument doc, string nodeName, string nodeText)
        {
            XmlNode xmlNode = doc.CreateElement(nodeName);
            if ((nodeText != null) && (nodeText != ""))
            {
                xmlNode.InnerText = nodeText;
            }
            return xmlNode;
        }
        /// <summary>
        /// Produces an element with no text.
        /// </summary>
        internal static XmlNode CreateXmlNode(XmlDocument doc, string nodeName)
        {
            return CreateXmlNode(doc, nodeName, null);
        }
        /// <summary>
        /// Creates an attribute with the given value; the caller must add it to an element.
        /// </summary>
        internal static XmlAttribute CreateXmlAttribute(XmlDocument doc, string nodeName, string nodeText)
        {
            XmlAttribute xmlNode = doc.CreateAttribute(nodeName);
            xmlNode.Value = nodeText;

            return xmlNode;
        }
    }
}
