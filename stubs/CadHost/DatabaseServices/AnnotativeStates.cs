// Stand-in for the CAD system: whether an object is annotative (drawn at the annotation scales it has).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum AnnotativeStates
    {
        False = 0,
        True = 1,
        NotApplicable = 2
    }
}
