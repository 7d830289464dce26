// Stand-in for the CAD system: a multiline: a path of vertices drawn with the lines of its style. In
// the drawing file: MLINE <handle> <style handle> <x,y,z> <x,y,z>...
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Mline : Entity
    {
        public ObjectId Style { get; set; }

        internal List<Point3d> Vertices { get; private set; } = new List<Point3d>();

        internal string ToRecord()
        {
            return "MLINE " + ObjectId.Handle + " " + Style.Handle + string.Concat(Vertices.Select(p => " " + p.ToString().Trim('(', ')')));
        }

        internal override void CopyCollections()
        {
            Vertices = new List<Point3d>(Vertices);
        }
    }
}
