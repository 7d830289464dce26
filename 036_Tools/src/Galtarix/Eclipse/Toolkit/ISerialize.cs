using System;

namespace Galtarix.Eclipse.Toolkit
{
    /// <summary>
    /// A class that writes its members by key to a Serializer and reads them back from a Deserializer.
    /// </summary>
    public interface ISerialize
    {
        /// <summary>
        /// Stored with the object and handed back to Deserialize.
        /// </summary>
        int ClassVersion { get; }

        void Serialize(Serializer serializer);

        void Deserialize(Deserializer deserializer, int classVersion);
    }
}
