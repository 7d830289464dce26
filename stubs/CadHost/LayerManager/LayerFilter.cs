// Stand-in for the CAD system: its layer manager's namespace, which part 026 imports (nothing in it is called).
namespace Autodesk.AutoCAD.LayerManager
{
    public class LayerFilter
    {
    }
}
