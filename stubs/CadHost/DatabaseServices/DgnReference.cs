// Stand-in for the CAD system: an attached DGN underlay.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DgnReference : Entity
    {
    }
}
