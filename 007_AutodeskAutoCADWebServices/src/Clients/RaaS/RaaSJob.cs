/*
 * Request body for StartRender: RaaSClient serializes this DataContract to JSON with the user
 * info, an optional description and the scenes to render.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.RaaS
{
  using System;
  using System.Runtime.Serialization;
  using System.Security.Cryptography;
  using Autodesk.AutoCAD.Internal;

  [Serializable]
  [DataContract]
  public class RaaSJob
  {
    [DataMember]
    public RaaSUserInfo UserInfo
    {
      get;
      set;
    }

    [DataMember(IsRequired = false)]
    public string Description
    {
      get;
      set;
    }
    [DataMember()]
    public RaaSScene[] Scenes
    {
      get;
      set;
    }

  }
}
