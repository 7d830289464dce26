/*
 * Loads an XML file, finds the element named keyName directly under the root, and rebuilds the
 * object from it through Deserializer.ReadObject.
 */
using System;
using System.Runtime.Serialization;
using System.Xml;

namespace Galtarix.Eclipse.Toolkit
{
    /// <summary>
    /// Reads an object that TextSerializer wrote under keyName.
    /// </summary>
    public static class TextDeserializer
    {
        public static T ReadFile<T>(string fileName, string keyName) where T : ISerialize, new()
        {
            XmlDocument document = new XmlDocument();
            try
            {
                document.Load(fileName);
            }
            catch (XmlException ex)
            {
                // Malformed XML is rethrown as a SerializationException. Other load errors, such
                // as a missing file, pass through unchanged.
                throw new SerializationException(ex.Message, ex);
            }

            XmlElement node = document.DocumentElement == null ? null : document.DocumentElement[keyName];
            if (node == null)
            {
                throw new SerializationException(string.Format("'{0}' holds no '{1}'.", fileName, keyName));
            }

            return (T)Deserializer.ReadObject(node, typeof(T));
        }
    }
}
