// Stand-in for the CAD system: the side a leader leaves from.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum LeaderDirectionType
    {
        UnknownLeader = 0,
        LeftLeader = 1,
        RightLeader = 2,
        TopLeader = 3,
        BottomLeader = 4,
    }
}
