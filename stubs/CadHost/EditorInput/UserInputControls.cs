// Stand-in for the CAD system: what a drag's point prompt accepts.
namespace Autodesk.AutoCAD.EditorInput
{
    [System.Flags]
    public enum UserInputControls
    {
        GovernedByOrthoMode = 1,
        NullResponseAccepted = 2,
        NoNegativeResponseAccepted = 4,
        NoZeroResponseAccepted = 8,
        Accept3dCoordinates = 128
    }
}
