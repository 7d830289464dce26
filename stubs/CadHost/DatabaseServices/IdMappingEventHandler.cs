// Stand-in for the CAD system: a handler of the clone events.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public delegate void IdMappingEventHandler(object sender, IdMappingEventArgs e);
}
