// Stand-in for the CAD system: a subdivision mesh, which can be turned into a solid (its extents) when it is closed.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class SubDMesh : Entity
    {
        internal Point3d Min { get; set; }

        internal Point3d Max { get; set; }

        public bool Watertight => true;

        public Solid3d ConvertToSolid(bool convertAsSmooth, bool optimize)
        {
            return new Solid3d { Min = Min, Max = Max, Shape = "mesh" };
        }

        public Entity ConvertToSurface(bool convertAsSmooth, bool optimize)
        {
            return ConvertToSolid(convertAsSmooth, optimize);
        }
    }
}
