// Stand-in for the CAD system: a context that objects can be drawn in (the drawing's annotation scales).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class ObjectContext
    {
        public string Name { get; internal set; }
    }
}
