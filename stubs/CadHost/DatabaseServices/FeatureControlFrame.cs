// Stand-in for the CAD system: a geometric tolerance frame.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class FeatureControlFrame : Entity
    {
    }
}
