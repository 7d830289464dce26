/*
 * Bundles two Matrix3d values in the fields tm and xtm; the inherited list starts empty.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.ExportLayout;

internal sealed class MatrixPair : List<Matrix3d>
{
    public Matrix3d tm;
    public Matrix3d xtm;

    public MatrixPair(Matrix3d a, Matrix3d b)
    {
        tm = a;
        xtm = b;
    }
}
