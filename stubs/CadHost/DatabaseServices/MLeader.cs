// Stand-in for the CAD system: a multileader.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class MLeader : Entity
    {
        public void recomputeBreakPoints()
        {
        }
    }
}
