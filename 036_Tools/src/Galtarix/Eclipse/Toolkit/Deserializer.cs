/*
 * Reads back the keyed members that Serializer wrote, each stored as a child element named by its
 * key under a Members element. Read finds the element for a key and picks one of three paths: a
 * Null attribute gives default(T), an ISerialize type is rebuilt through ReadObject, and any other
 * type is parsed from its text by the type converter. ReadObject and the object's own Deserialize
 * call each other, so nested objects are read depth first.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Xml;

namespace Galtarix.Eclipse.Toolkit
{
    /// <summary>
    /// Reads the keyed members that Serializer wrote. A key that is not there throws a
    /// SerializationException.
    /// </summary>
    public class Deserializer
    {
        private readonly XmlElement m_members;

        internal Deserializer(XmlElement members)
        {
            m_members = members;
        }

        public T Read<T>(string key)
        {
            // A null Members element makes every key count as missing. The indexer returns the
            // first child element with that name.
            XmlElement element = m_members == null ? null : m_members[key];
            if (element == null)
            {
                throw new SerializationException(string.Format("The member '{0}' is missing.", key));
            }

            if (element.GetAttribute("Null") == "true")
            {
                // For a value type this is its zero value, for example 0 for int.
                return default(T);
            }

            if (typeof(ISerialize).IsAssignableFrom(typeof(T)))
            {
                return (T)ReadObject(element, typeof(T));
            }

            try
            {
                // Any converter failure, such as text that is not a number for an int, is rethrown
                // as a SerializationException naming the key.
                return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFromInvariantString(element.InnerText);
            }
            catch (Exception ex)
            {
                throw new SerializationException(string.Format("The member '{0}' cannot be read as {1}.", key, typeof(T).Name), ex);
            }
        }

        /// <summary>
        /// Creates an object of type from node's Class, Version and Members elements.
        /// </summary>
        internal static object ReadObject(XmlElement node, Type type)
        {
            XmlElement className = node["Class"];
            // Only the short type name is compared, so the namespace is not checked.
            if (className == null || className.InnerText != type.Name)
            {
                throw new SerializationException(string.Format("'{0}' does not hold a {1}.", node.Name, type.Name));
            }

            int version;
            XmlElement versionNode = node["Version"];
            // A Version element that is missing or not a number leaves version at 0.
            int.TryParse(versionNode == null ? null : versionNode.InnerText, out version);

            // The type needs a parameterless constructor for this call.
            ISerialize obj = (ISerialize)Activator.CreateInstance(type);
            obj.Deserialize(new Deserializer(node["Members"]), version);
            return obj;
        }
    }
}
