// Stand-in for the CAD system: a list of colours.
namespace Autodesk.AutoCAD.Colors
{
    public class EntityColorCollection : System.Collections.Generic.List<EntityColor>
    {
    }
}
