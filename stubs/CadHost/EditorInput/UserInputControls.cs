// Stand-in for the CAD system: the input that a prompt takes (the stand-in's prompts take typed points).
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
