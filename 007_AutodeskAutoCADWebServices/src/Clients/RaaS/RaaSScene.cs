/*
 * One scene of a RaaSJob, holding the file URI, a name and the renderings to produce from it,
 * serialized under the contract name Scene.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.RaaS
{
  using System;
  using System.Runtime.Serialization;
  using Autodesk.AutoCAD.Internal;

  [Serializable]
  [DataContract(Name = "Scene")]
  public class RaaSScene
  {
    [DataMember()]
    public string FileUri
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

    [DataMember()]
    public RaaSRendering[] Renderings
    {
      get;
      set;
    }
}
}
