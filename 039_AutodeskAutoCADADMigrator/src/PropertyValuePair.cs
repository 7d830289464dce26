/*
 * Pairs a reflected member with the ObjectProps that wraps its value; CustomizationCompare reads
 * PropertyInfo, which is that wrapper, not the member.
 */
using Autodesk.AutoCAD.ADMigrator;
using System.Reflection;
namespace Autodesk.AutoCAD.ADMigrator
{
  public class PropertyValuePair
  {
    public PropertyValuePair(MemberInfo name, ObjectProps value)
    {
      Name = name;
      PropertyInfo = value;

    }
    public MemberInfo Name
    {
      get;
      set;
    }

    public ObjectProps PropertyInfo
    {
      get;
      set;
    }
  }
}
