// Stand-in for the CAD system: the answer to the question whether meshes are turned into solids.
namespace Autodesk.AutoCAD.Internal
{
    public enum MeshConversionType
    {
        None = 0,
        Cancel = 1,
        EnclosedSolid = 2,
    }
}
