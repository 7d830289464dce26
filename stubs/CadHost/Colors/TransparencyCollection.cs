// Stand-in for the CAD system: a list of transparencies.
namespace Autodesk.AutoCAD.Colors
{
    public class TransparencyCollection : System.Collections.Generic.List<Transparency>
    {
    }
}
