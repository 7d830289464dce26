/*
 * Data contract for one rendering, used both inside a submitted RaaSScene and in the renderings a
 * RaaSResponse returns. Enum-valued fields travel as strings in private members. The typed
 * properties parse them with RaaSEnumParser, so unknown or missing text reads as the Unknown or
 * Unkown default. Setting a typed property stores the enum name.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.RaaS {
    using System;
    using System.Runtime.Serialization;
    using Autodesk.AutoCAD.Internal;


    [Serializable, DataContract]
    public class RaaSRendering
    {
        [DataMember(Name = "Status", EmitDefaultValue = false)]
        private string mStatus;

        /// <summary>
        /// Holds the lowercased name written by the RenderSetting setter; parsing ignores case, so
        /// the value reads back unchanged.
        /// </summary>
        [DataMember(Name = "RenderSettingName")]
        private string mRenderSettingName;

        /// <summary>
        /// Shared with WorkerType: both the TypeString and Type wire members map onto this one
        /// field, so whichever the serializer assigns last decides what WorkerType returns.
        /// </summary>
        [DataMember(Name = "TypeString")]
        private string mWorkTypeString;

        [DataMember(Name = "RenderKernel")]
        private string mRenderingKernel;

        [DataMember(EmitDefaultValue = false)]
        public string GroupId
        {
            get;
            set;
        }

        /// <summary>
        /// Omitted when null, so a rendering without an id serializes with no Id member.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public Guid? Id
        {
            get;
            set;
        }

        [DataMember(EmitDefaultValue = false)]
        public string Message
        {
            get;
            set;
        }

        [IgnoreDataMember]
        public RaaSStatus Status
        {
            get
            {
                return RaaSEnumParser.ParseEnum(mStatus, RaaSStatus.Unknown);
            }
            set
            {
                mStatus = value.ToString();
            }
        }

        [DataMember()]
        public string ResultFileName
        {
            get;
            set;
        }

        /// <summary>
        /// Progress and QueuedTime are skipped on output when zero, because EmitDefaultValue is
        /// false.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public double Progress
        {
            get;
            set;
        }

        [DataMember(EmitDefaultValue = false)]
        public int QueuedTime
        {
            get;
            set;
        }

        [DataMember()]
        public bool IsRenderProgressive
        {
            get;
            set;
        }

        [DataMember()]
        public string RenderCameraName
        {
            get;
            set;
        }

        [DataMember()]
        public string RenderPreset
        {
            get;
            set;
        }

        [DataMember()]
        public string Name
        {
            get;
            set;
        }

        [IgnoreDataMember]
        public RaaSRenderSetting RenderSetting
        {
            get
            {
                return RaaSEnumParser.ParseEnum(mRenderSettingName, RaaSRenderSetting.Unkown);
            }
            set
            {
                mRenderSettingName = value.ToString().ToLower();
            }
        }

        /// <summary>
        /// Unlike the other typed properties, this one is itself a data member. It is emitted as
        /// Type from the parsed enum, while the raw field goes out as TypeString.
        /// </summary>
        [DataMember(Name = "Type")]
        public RaaSWorkerType WorkerType
        {
            get
            {
                return RaaSEnumParser.ParseEnum(mWorkTypeString, RaaSWorkerType.Unkown);
            }
            set
            {
                mWorkTypeString = value.ToString();
            }
        }

        [IgnoreDataMember]
        public RaaSKernelType RenderKernel
        {
            get
            {
                 return RaaSEnumParser.ParseEnum(mRenderingKernel, RaaSKernelType.Unknown);
            }
            set
            {
                mRenderingKernel = value.ToString();
            }
        }

        [DataMember(EmitDefaultValue = false)]
        public string RenderingType
        {
            get;
            set;
        }

        [DataMember(EmitDefaultValue = false)]
        public string Scene
        {
            get;
            set;
        }

        [DataMember()]
        public RaaSStorage Storage
        {
            get;
            set;
        }

    }
}
