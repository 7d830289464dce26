// Stand-in for the CAD system: a dimension: its overall scale and its measurement's linear factor.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class Dimension : Entity
    {
        public double Dimscale { get; set; } = 1;

        public double Dimlfac { get; set; } = 1;
    }
}
