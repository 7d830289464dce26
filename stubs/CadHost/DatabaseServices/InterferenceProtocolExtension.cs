// Stand-in for the CAD system: the interference check of two 3D solids. There is no modelling kernel:
// a solid is its extents (an axis-aligned box, see Solid3d), so the interference is the box that both
// boxes share; boxes that only touch or lie apart make none.
using System;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class InterferenceProtocolExtension : Autodesk.AutoCAD.Runtime.RXObject
    {
        internal static InterferenceProtocolExtension Solids { get; } = new InterferenceProtocolExtension();

        /// <summary>The solids where the two entities overlap (none when they don't); entities that are no solids throw eNotApplicable.</summary>
        public virtual Entity[] CreateInterferenceObjects(Entity entity1, Entity entity2, int flags)
        {
            if (!(entity1 is Solid3d a) || !(entity2 is Solid3d b))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable);
            var min = new Point3d(Math.Max(a.Min.X, b.Min.X), Math.Max(a.Min.Y, b.Min.Y), Math.Max(a.Min.Z, b.Min.Z));
            var max = new Point3d(Math.Min(a.Max.X, b.Max.X), Math.Min(a.Max.Y, b.Max.Y), Math.Min(a.Max.Z, b.Max.Z));
            if (min.X >= max.X || min.Y >= max.Y || min.Z >= max.Z)
                return new Entity[0];
            return new Entity[] { new Solid3d { Min = min, Max = max, Shape = "interference(" + a.ObjectId.Handle + " " + b.ObjectId.Handle + ")" } };
        }
    }
}
