/*
 * Reply to a start or cancel call, carrying a success flag, error text and the renderings created.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.RaaS
{
  using System;
  using System.Runtime.Serialization;

  [Serializable]
  [DataContract]
  public class RaaSResponse
  {
    [DataMember(Name = "is_success")]
    private string mIsSuccess;
    [IgnoreDataMember]
    public bool IsSuccess
    {
      get
      {
        // Only "T" or "t" counts as success; "F", "true" or a missing flag all read as false.
        return "T".Equals(mIsSuccess, StringComparison.InvariantCultureIgnoreCase);
      }
      set
      {
        mIsSuccess = value ? "T" : "F";
      }
    }

    [DataMember(Name = "error")]
    public string Error
    {
      get;
      set;
    }

    [DataMember(Name = "response")]
    public RaaSRendering[] Renderings
    {
      get;
      set;
    }
}
}
