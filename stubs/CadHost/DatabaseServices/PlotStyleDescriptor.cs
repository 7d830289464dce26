// Stand-in for the CAD system: an object's plot style: its kind and the named style.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct PlotStyleDescriptor
    {
        public PlotStyleDescriptor(ObjectId id, PlotStyleNameType type)
        {
            Id = id;
            Type = type;
        }

        public ObjectId Id { get; }

        public PlotStyleNameType Type { get; }

        public static bool operator ==(PlotStyleDescriptor a, PlotStyleDescriptor b) => a.Id == b.Id && a.Type == b.Type;

        public static bool operator !=(PlotStyleDescriptor a, PlotStyleDescriptor b) => !(a == b);

        public override bool Equals(object obj) => obj is PlotStyleDescriptor d && d == this;

        public override int GetHashCode() => Id.GetHashCode() ^ (int)Type;
    }
}
