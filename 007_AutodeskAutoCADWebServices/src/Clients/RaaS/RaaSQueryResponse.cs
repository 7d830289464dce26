/*
 * Data contracts for the reply to RaaSClient.QueryStatus. RaaSQueryResponse holds a count and an
 * array of RaaSQueryRendering, each grouping actions, image parameters, render settings and job
 * info. Free-text service values such as the kernel and job status are kept as raw strings in
 * serialized fields. Typed properties parse them with RaaSEnumParser, so an unrecognised value
 * reads as Unknown instead of failing deserialization.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.RaaS
{
  using Autodesk.AutoCAD.Internal;
  using System;
  using System.Runtime.Serialization;

  [Serializable]
  [DataContract]
  public class RaaSQueryRenderingActions
  {
    [DataMember()]
    public string[] Actions
    {
      get;
      set;
    }
  }

  [Serializable]
  [DataContract]
  public class RaaSQueryRenderingImageParams
  {
    [DataMember()]
    public string ResultFileName
    {
      get;
      set;
    }
  }

  [Serializable]
  [DataContract]
  public class RaasQueryRenderingRender
  {
    /// <summary>
    /// Raw wire value of RenderKernel; the typed property is excluded from serialization.
    /// </summary>
    [DataMember(Name = "RenderKernel")]
    private string mRenderingKernel;

    [DataMember()]
    public string RenderCameraName
    {
      get;
      set;
    }

    /// <summary>
    /// Left out of serialized output when null.
    /// </summary>
    [DataMember(EmitDefaultValue = false)]
    public string RenderingType
    {
      get;
      set;
    }

    [IgnoreDataMember]
    public RaaSKernelType RenderKernel
    {
      get
      {
        return RaaSEnumParser.ParseEnum<RaaSKernelType>(mRenderingKernel, RaaSKernelType.Unknown);
      }
      set
      {
        mRenderingKernel = value.ToString();
      }
    }
  }

  [Serializable]
  [DataContract]
  public class RaaSQueryRenderingJobInfo
  {
    /// <summary>
    /// Raw JobStatus text; reading Status parses it, and writing Status stores the enum name.
    /// </summary>
    [DataMember(Name = "JobStatus", EmitDefaultValue = false)]
    public string mStatus;

    [DataMember(EmitDefaultValue = false)]
    public Guid? JobID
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

    /// <summary>
    /// With EmitDefaultValue false, a progress of 0 is not written on serialization.
    /// </summary>
    [DataMember(EmitDefaultValue = false)]
    public double Progress
    {
      get;
      set;
    }

    [DataMember(EmitDefaultValue = false)]
    public double QueuedTime
    {
      get;
      set;
    }
  }

  [Serializable]
  [DataContract]
  public class RaaSQueryRendering
  {
    [DataMember()]
    public RaaSQueryRenderingActions Actions
    {
      get;
      set;
    }

    [DataMember()]
    public RaaSQueryRenderingImageParams ImageParams
    {
      get;
      set;
    }

    [DataMember()]
    public RaasQueryRenderingRender Render
    {
      get;
      set;
    }

    [DataMember()]
    public RaaSQueryRenderingJobInfo JobInfo
    {
      get;
      set;
    }
  }

  [Serializable, DataContract]
  public class RaaSQueryResponse
  {
    /// <summary>
    /// Wire names here are lowercase, so the JSON must use count and renderings.
    /// </summary>
    [DataMember(Name = "count")]
    public int Count
    {
      get;
      set;
    }

    [DataMember(Name = "renderings")]
    public RaaSQueryRendering[] Renderings
    {
      get;
      set;
    }
  }
}
