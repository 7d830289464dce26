/*
 * User details sent in each RaaSJob. UserName is dropped from the JSON when null, while EmailFlag
 * and the user type, written under Type, are always emitted.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.RaaS
{
  using System;
  using System.Runtime.Serialization;
  using System.Security.Cryptography;
  using Autodesk.AutoCAD.Internal;


  [Serializable, DataContract(Name = "UserInfo")]
  public class RaaSUserInfo
  {
    [DataMember]
    public string UserId
    {
      get;
      set;
    }

    [DataMember(EmitDefaultValue = false)]
    public string UserName
    {
      get;
      set;
    }

    [DataMember]
    public bool EmailFlag
    {
      get;
      set;
    }

    [DataMember(Name="Type")]
    public RaaSUserType UserType
    {
      get;
      set;
    }
}
}
