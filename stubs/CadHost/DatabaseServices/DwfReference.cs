// Stand-in for the CAD system: an attached DWF underlay.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DwfReference : Entity
    {
    }
}
