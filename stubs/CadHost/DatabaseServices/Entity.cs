// Stand-in for the CAD system: a drawing object that belongs to a space (model space).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class Entity : DBObject
    {
    }
}
