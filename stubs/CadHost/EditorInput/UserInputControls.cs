// Stand-in for the CAD system: what a drag's point prompt accepts.
namespace Autodesk.AutoCAD.EditorInput
{
    [System.Flags]
    public enum UserInputControls
    {
        Accept3dCoordinates = 0x80,
        NullResponseAccepted = 0x8,
    }
}
