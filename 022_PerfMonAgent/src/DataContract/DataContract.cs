/*
 * Defines JSON data contracts read with DataContractJsonSerializer: an upgrade reply holding a
 * flag and plugin details, and a list of named xperf settings. Each ReadFromJSONStream reads one
 * object from the stream; the 'as' cast yields null if the result is not of the expected type.
 */
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.IO;

namespace PerfMonAgent.DataContract
{
  [DataContract]
  public class PluginInfo
  {
    /// <summary>
    /// These private properties still take part in serialization because they carry DataMember, so
    /// they are filled from JSON but cannot be read outside the class.
    /// </summary>
    [DataMember(Name="Name")]
    private string Name { get; set; }

    [DataMember(Name="CurrentVersion")]
    private string CurrentVersion { get; set; }

    [DataMember(Name="Installer")]
    private string Installer { get; set; }
  }

  [DataContract]
  public class PluginUpgrade
  {
    [DataMember(Name="Newer")]
    public bool Newer { get; set; }

    [DataMember(Name = "Model")]
    public PluginInfo Model { get; set; }

    public static PluginUpgrade ReadFromJSONStream(Stream JSONStream)
    {
      DataContractJsonSerializer deserializer = new(typeof(PluginUpgrade));
      return deserializer.ReadObject(JSONStream) as PluginUpgrade;
    }
  }

  [DataContract]
  public class XPerfSetting
  {
    [DataMember(Name="Name")]
    public string Name { get; set; }

    [DataMember(Name="Arg")]
    public string Arg { get; set; }

    [DataMember(Name="LogFileName")]
    public string LogFileName { get; set; }

  }

  [DataContract]
  class XPerfSettings
  {
    [DataMember(Name="Settings")]
    public XPerfSetting[] Settings {get; set; }

    public static XPerfSettings ReadFromJSONStream(Stream JSONStream)
    {
      DataContractJsonSerializer deserializer = new(typeof(XPerfSettings));
      return deserializer.ReadObject(JSONStream) as XPerfSettings;
    }
  }
}
