// Stand-in for the CAD system: a leader, with its overall scale.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Leader : Entity
    {
        public double Dimscale { get; set; } = 1;
    }
}
