/*
 * Base wrapper that pairs a value with a property name, which is empty when unnamed; subclasses
 * decide which comparer handles them and supply the brief string used in the XML output.
 */
using Autodesk.AutoCAD.ADMigrator;
namespace Autodesk.AutoCAD.ADMigrator
{
  public abstract class ObjectProps
  {
    private object m_obj;
    public object TheObject { get { return m_obj; } }
    public string Name { get; set; }
    public ObjectProps(string name, object obj)
    {
      m_obj = obj;
      Name = name;
    }

    public ObjectProps(object obj)
    {
      m_obj = obj;
      Name = "";
    }

    public abstract string GetBriefString();
  }
}
