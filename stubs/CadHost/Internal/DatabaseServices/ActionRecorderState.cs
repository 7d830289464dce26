// Stand-in for the CAD system: the state of the action recorder (named by part 013, not used).
namespace Autodesk.AutoCAD.Internal.DatabaseServices
{
    public enum ActionRecorderState
    {
    }
}
