// Stand-in for the CAD system: the ids of a clone that is under way.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class IdMappingEventArgs : System.EventArgs
    {
        public IdMappingEventArgs(IdMapping idMapping)
        {
            IdMapping = idMapping;
        }

        public IdMapping IdMapping { get; }
    }
}
