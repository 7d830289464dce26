/*
 * Storage description attached to a RaaSRendering: a type parsed from the raw Type string and a
 * paths object holding a folder URL.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.RaaS {
    using System;
    using System.Runtime.Serialization;
    using Autodesk.AutoCAD.Internal;


    [Serializable, DataContract]
    public class RaaSStoragePaths
    {
        /// <summary>
        /// IsRequired makes deserialization fail with a SerializationException when
        /// StorageFolderUrl is absent.
        /// </summary>
        [DataMember(IsRequired=true)]
        public string StorageFolderUrl
        {
            get;
            set;
        }
    }

    [Serializable, DataContract]
    public class RaaSStorage
    {
        [DataMember(Name="Type")]
        private string mStorageType;

        [IgnoreDataMember]
        public RaaSStorageType StorageType
        {
            get
            {
                // Unknown or missing type text reads as RaaSStorageType.Unknown.
                return RaaSEnumParser.ParseEnum(mStorageType, RaaSStorageType.Unknown);
            }
            set
            {
                mStorageType = value.ToString();
            }
        }

        [DataMember]
        public RaaSStoragePaths Paths
        {
            get;
            set;
        }
    }
}
