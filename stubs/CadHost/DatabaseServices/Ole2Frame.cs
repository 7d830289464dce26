// Stand-in for the CAD system: an embedded OLE object.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Ole2Frame : Entity
    {
    }
}
