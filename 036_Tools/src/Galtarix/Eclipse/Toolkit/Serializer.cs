using System;
using System.ComponentModel;
using System.Xml;

namespace Galtarix.Eclipse.Toolkit
{
    /// <summary>
    /// Writes keyed members as child elements of a Members element. A member that implements
    /// ISerialize is written as a nested Class/Version/Members element; any other value is written
    /// as the invariant text of its type converter.
    /// </summary>
    public class Serializer
    {
        private readonly XmlElement m_members;

        internal Serializer(XmlElement members)
        {
            m_members = members;
        }

        public void Write(string key, object value)
        {
            XmlElement element = m_members.OwnerDocument.CreateElement(key);
            m_members.AppendChild(element);

            if (value == null)
            {
                element.SetAttribute("Null", "true");
            }
            else if (value is ISerialize)
            {
                WriteObject(element, (ISerialize)value);
            }
            else
            {
                element.InnerText = TypeDescriptor.GetConverter(value.GetType()).ConvertToInvariantString(value);
            }
        }

        /// <summary>
        /// Fills node with the Class, Version and Members elements of obj.
        /// </summary>
        internal static void WriteObject(XmlElement node, ISerialize obj)
        {
            XmlDocument document = node.OwnerDocument;
            node.AppendChild(document.CreateElement("Class")).InnerText = obj.GetType().Name;
            node.AppendChild(document.CreateElement("Version")).InnerText = obj.ClassVersion.ToString();
            XmlElement members = (XmlElement)node.AppendChild(document.CreateElement("Members"));
            obj.Serialize(new Serializer(members));
        }
    }
}
