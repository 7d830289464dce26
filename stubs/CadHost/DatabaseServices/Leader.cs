// Stand-in for the CAD system: a leader line.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Leader : Curve
    {
        public double Dimscale { get; set; } = 1;

        public void EvaluateLeader()
        {
        }
    }
}
