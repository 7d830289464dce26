using System;
using System.Xml;

namespace Galtarix.Eclipse.Toolkit
{
    /// <summary>
    /// Writes an ISerialize object to an XML text file as
    /// SerializedRoot/keyName/{Class, Version, Members}.
    /// </summary>
    public static class TextSerializer
    {
        public static void WriteFile(string fileName, string keyName, ISerialize obj)
        {
            XmlDocument document = new XmlDocument();
            document.AppendChild(document.CreateXmlDeclaration("1.0", "utf-8", null));
            XmlNode root = document.AppendChild(document.CreateElement("SerializedRoot"));
            XmlElement node = (XmlElement)root.AppendChild(document.CreateElement(keyName));
            Serializer.WriteObject(node, obj);
            document.Save(fileName);
        }
    }
}
