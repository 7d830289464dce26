using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.GraphicsInterface;
using Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Emits entities instead of rendering. Primitive methods that append output return false. Draw
    /// returns true once it has handled a drawable. Non-filled chord and sector arcs, meshes below
    /// 2 by 2, shells with too few points or face entries, and source polylines under two vertices
    /// return true and append nothing.
    /// </summary>
    internal sealed class GiWorldGeometry : WorldGeometry
    {
        /// <summary>
        /// Supplies the sub-entity traits read for the fill type, and the SourceEntity whose type
        /// steers how polylines, text and ellipses are rebuilt.
        /// </summary>
        GiWorldDraw _worldDraw;

        GiContext _context;
        /// <summary>
        /// Each entry keeps the pushed matrix and, in xtm, the product of every matrix pushed so
        /// far. The top entry's xtm is the current model-to-world transform, and an empty stack
        /// means identity.
        /// </summary>
        Stack<MatrixPair> _transformStack;
        /// <summary>
        /// Output sink: every entity and text style name produced by the primitive methods is
        /// appended here.
        /// </summary>
        DisplayIngredients _ingredients;

        public GiWorldGeometry(
            GiWorldDraw wd,
            GiContext ctx,
            ref DisplayIngredients ing)
        {
            this._worldDraw = wd;
            this._context = ctx;
            // Starts empty, so ModelToWorldTransform is identity until the first push.
            this._transformStack = new Stack<MatrixPair>();
            this._ingredients = ing;
        }

        public override Matrix3d ModelToWorldTransform
        {
            get
            {
                // Reads the cumulative product from the top entry, not just the last pushed
                // matrix.
                if (_transformStack.Count > 0)
                    return _transformStack.Peek().xtm;
                else
                    return Matrix3d.Identity;
            }
        }

        public override Matrix3d WorldToModelTransform
        {
            get
            {
                // The inverse is recomputed on every read; with no pushes the result is identity.
                if (_transformStack.Count > 0)
                    return _transformStack.Peek().xtm.Inverse();
                else
                    return Matrix3d.Identity;
            }
        }

        public override bool Circle(Point3d center, double radius, Vector3d normal)
        {
            // Only FillAlways produces a filled disk; every other fill type yields a plain circle
            // outline.
            if (_worldDraw.SubEntityTraits.FillType == FillType.FillAlways)
            {
                CreateFilledCircle(center, radius, normal);
            }
            else
            {
                Circle circ = new Circle(center, normal, radius);
                // TransformEntity drops a failing transform, so the circle is appended even when
                // the model transform could not be applied to it.
                TransformEntity(circ);
                _ingredients.Append(circ);
            }
            return false;
        }

        public override bool Circle(Point3d firstPoint, Point3d secondPoint, Point3d thirdPoint)
        {
            // The circle through the three points supplies the center, radius and normal for both
            // the filled and the outline form.
            CircularArc3d arc = new CircularArc3d(firstPoint, secondPoint, thirdPoint);

            if (_worldDraw.SubEntityTraits.FillType == FillType.FillAlways)
            {
                CreateFilledCircle(arc.Center, arc.Radius, arc.Normal);
            }
            else
            {
                Circle circ = new Circle(arc.Center, arc.Normal, arc.Radius);
                TransformEntity(circ);
                _ingredients.Append(circ);
            }
            return false;
        }

        public override bool CircularArc(
            Point3d start,
            Point3d point,
            Point3d endingPoint,
            ArcType arcType)
        {
            bool bFilled = _worldDraw.SubEntityTraits.FillType == FillType.FillAlways;

            CircularArc3d arc = new CircularArc3d(start, point, endingPoint);

            switch (arcType)
            {
                case ArcType.ArcSimple:
                    {
                        // CircularArc3d measures its start and end angles from its own
                        // ReferenceVector, while an Arc entity measures them from the X axis of
                        // its plane. Adding the reference vector's angle on that plane converts
                        // one to the other. Example: a reference vector at 30 degrees and arc
                        // angles 0 to 90 degrees give an Arc from 30 to 120 degrees.
                        Plane pl = new Plane(arc.Center, arc.Normal);
                        double elevation = arc.ReferenceVector.AngleOnPlane(pl);

                        double startAngle = arc.StartAngle + elevation;
                        double endAngle = arc.EndAngle + elevation;

                        Arc clArc = new Arc(arc.Center, arc.Normal, arc.Radius, startAngle, endAngle);

                        TransformEntity(clArc);
                        _ingredients.Append(clArc);
                    }
                    break;

                case ArcType.ArcChord:
                    {
                        // Chord and sector fills are built only for FillAlways. Otherwise the
                        // method returns true at once and appends nothing.
                        if (bFilled)
                            CreateFilledChordArc(arc.Center, start, arc.StartAngle, arc.EndAngle, arc.Normal);
                        else
                            return true;
                        break;
                    }

                case ArcType.ArcSector:
                    {
                        if (bFilled)
                            CreateFilledSectorArc(arc.Center, start, endingPoint, arc.Radius, arc.Normal, Math.Abs(arc.EndAngle - arc.StartAngle));
                        else
                            return true;
                        break;
                    }
            }
        	
            return false;
        }

        public override bool CircularArc(
            Point3d center,
            double radius,
            Vector3d normal,
            Vector3d startVector,
            double sweepAngle,
            ArcType arcType)
        {
            bool bFilled = _worldDraw.SubEntityTraits.FillType == FillType.FillAlways;
            switch (arcType)
            {
                case ArcType.ArcSimple:
                    {
                        Plane pl = new Plane(center, normal);
                        // The start vector's angle on the plane becomes the Arc's start angle, and
                        // the sweep is added to it. Example: a start vector at π/4 with a sweep of
                        // π/2 gives an Arc from π/4 to 3π/4.
                        double elevation = startVector.AngleOnPlane(pl);

                        double startAngle = elevation;
                        double endAngle = elevation + sweepAngle;

                        Arc clArc = new Arc(center, normal, radius, startAngle, endAngle);

                        TransformEntity(clArc);
                        _ingredients.Append(clArc);
                    }
                    break;

                case ArcType.ArcSector:
                    {
                        if (bFilled)
                            CreateFilledSectorArc(center, radius, normal, startVector, sweepAngle);
                        else
                            return true;
                        break;
                    }

                case ArcType.ArcChord:
                    {
                        if (bFilled)
                        {
                            // The start angle is taken with Atan2 on the world X and Y offsets,
                            // not on the arc's plane, before the chord fill is built.
                            Point3d startPoint = center + startVector;
                            double startAngle = Math.Atan2(startPoint.Y - center.Y, startPoint.X - center.X);
                            double endAngle = startAngle + sweepAngle;
                            CreateFilledChordArc(center, startPoint, startAngle, endAngle, normal);
                        }
                        else
                            return true;

                        break;
                    }
            }
            return false;
        }

        public override bool Draw(Drawable ent)
        {
            // Without DrawableTraits the drawable cannot set its attributes, so nothing is drawn
            // and false is returned.
            DrawableTraits dt = _worldDraw.SubEntityTraits as DrawableTraits;
            if (dt == null)
                return false;

            // The previous source is saved so that a nested Draw reached from inside ent.WorldDraw
            // can set its own source. The outer source is then restored for the outer drawable's
            // remaining primitives.
            Entity save = this._worldDraw.SourceEntity;
            this._worldDraw.SourceEntity = ent as Entity;
            // Lets the drawable set its own attributes on the shared traits before any of its
            // primitives arrive.
            ent.SetAttributes(dt);

            // Drawables that are not entities are always drawn; entities are drawn only when
            // Visible is true.
            if (_worldDraw.SourceEntity == null || (_worldDraw.SourceEntity != null && _worldDraw.SourceEntity.Visible == true))
            {
                // A false result from WorldDraw asks for viewport-dependent graphics, so
                // ViewportDraw is called with a viewport draw wrapping this world draw.
                if (ent.WorldDraw(_worldDraw) == false)
                {
                    GiViewportDraw vd = new GiViewportDraw(_worldDraw);
                    ent.ViewportDraw(vd);
                }
            }
            // Restored on every path, including when an invisible entity was skipped.
            _worldDraw.SourceEntity = save;

            return true;
        }

        public override bool Mesh(
            int rows,
            int columns,
            Point3dCollection points,
            EdgeData edgeData,
            FaceData faceData,
            VertexData vertexData,
            bool bAutoGenerateNormals)
        {
            // Fewer than two rows or columns forms no cell, so the method returns true with
            // nothing appended.
            if (rows < 2 || columns < 2)
                return true;

            // Points are read row by row. i walks the current row, and j, starting at columns,
            // walks the same column one row down. Each cell i, i+1, j+1, j is split into two Solid
            // triangles. Example with 2 rows of 3 points: the cells use points 0,1,4,3 and
            // 1,2,5,4.
            if (_worldDraw.SubEntityTraits.FillType == FillType.FillAlways)
            {
                // Create a list of points with an appropriately-sized buffer.
                Point3d[] acPts = new Point3d[4];

                // Create i counter
                int i = 0;

                // Create j counter
                int j = columns;

                for (int k = 0; k < (rows - 1); k++)
                {
                    for (int l = 0; l < (columns - 1); l++)
                    {
                        // Define four points based on the points structure
                        // and i, j counters.
                        acPts[0] = points[i];
                        acPts[1] = points[i + 1];
                        acPts[2] = points[j + 1];
                        acPts[3] = points[j];


                        // Triangles 0-1-3 and 1-3-2 of the cell share the diagonal from acPts[1]
                        // to acPts[3], which together cover the quad.
                        Solid solid1 = new Solid(acPts[0], acPts[1], acPts[3]);
                        // Transformed directly with no exception handling, unlike entities passed
                        // through TransformEntity.
                        solid1.TransformBy(ModelToWorldTransform);
                        _ingredients.Append(solid1);

                        Solid solid2 = new Solid(acPts[1], acPts[3], acPts[2]);
                        solid2.TransformBy(ModelToWorldTransform);
                        _ingredients.Append(solid2);

                        // Increase the counters before executing
                        // another iteration.
                        i++;
                        j++;
                    }

                    // Increment counters in order to jump to
                    // the next row of points.
                    i++;
                    // The extra increment skips the last point of each row, which starts no cell.
                    // In a 3-column mesh, after row 0 i moves from 2 to 3 and j from 5 to 6.
                    j++;
                }
            }
            else
            {
                // Outline mode builds one simple polygon mesh, open in both directions, from the
                // same rows-by-columns grid.
                PolygonMesh poly = new PolygonMesh(
                    PolyMeshType.SimpleMesh,
                    rows, columns,
                    points, false, false);
                poly.TransformBy(ModelToWorldTransform);
                _ingredients.Append(poly);
            }
            return false;
        }

        public override bool Polygon(Point3dCollection points)
        {
            // FillNever gives a closed 3D polyline outline; every other fill type is filled with
            // Solids below.
            if (_worldDraw.SubEntityTraits.FillType == FillType.FillNever)
            {//Service 3d polyline needed
                Polyline3d pl3d = new Polyline3d(Poly3dType.SimplePoly, points, true);
                pl3d.TransformBy(ModelToWorldTransform);
                _ingredients.Append(pl3d);
                return false;
            }

            if (points.Count < 3)
                return false;

            int start = 0;
            int end = points.Count - 1; //last point

            // Fills from both ends toward the middle, each pass covering points start, start+1,
            // end-1 and end. Example with 6 points: quads 0,1,5,4 then 1,2,4,3. With 5 points:
            // quad 0,1,4,3 then triangle 1,2,3. The loop stops once fewer than three points remain
            // between the indices.
            for (; end - start >= 2; start++, end--)
            {
                Polygon(points, start, end);//Polygon overload: see source code below
            }
            return false;
        }

        /// <summary>
        /// True when the curve is closed, or when the given points equal the curve's own start and
        /// end. Polyline uses it to decide whether the passed points span the whole source ellipse
        /// or spline.
        /// </summary>
        public bool EndPointsMatch(Point3d startPoint, Point3d endPoint, Curve curve)
        {
            return (curve.Closed || (startPoint == curve.StartPoint && endPoint == curve.EndPoint));
        }

        public override bool Polyline(Point3dCollection points, Vector3d normal, System.IntPtr subEntityMarker)
        {
            bool bUseBaseClassImpl = false;

            // A polyline of more than two points whose first and last points coincide is marked
            // closed in every rebuilt form below.
            bool bAddLastPoint = false;
            if (points.Count > 2)
            {
                bAddLastPoint = points[0].IsEqualTo(points[points.Count - 1]);
            }

            Entity entToAdd = null;
            // The source entity's type picks the rebuilt entity, so the output keeps the source's
            // kind where a branch matches. Ellipse and spline sources whose end points do not
            // match, and unmatched types with other than two points, fall to the generic planar or
            // 3D polyline.
            if (this._worldDraw.SourceEntity is Line && points.Count == 2)
            {
                entToAdd = new Line(points[0], points[1]);
            }
            else if (this._worldDraw.SourceEntity is Polyline || this._worldDraw.SourceEntity is Polyline2d)
            {
                //reconstruct polyline
                Polyline pl = new Polyline(points.Count);
                for (int i = 0; i < points.Count; i++)
                {
                    // Only X and Y are kept, with zero bulge and default widths, so any curvature
                    // survives only as the passed points.
                    pl.AddVertexAt(i, new Point2d(points[i].X, points[i].Y), 0, -1, -1);
                }

                if (bAddLastPoint)
                {
                    pl.Closed = true;
                }

                entToAdd = pl;
            }
            else if (this._worldDraw.SourceEntity is Polyline3d)
            {
                //reconstruct polyline
                Polyline3d pl = new Polyline3d(Poly3dType.SimplePoly, points, false);

                if (bAddLastPoint)
                {
                    pl.Closed = true;
                }

                entToAdd = pl;
            }
            else if (this._worldDraw.SourceEntity is Ellipse)
            {
                // A full ellipse is replaced by a copy of the source entity; a partial one falls
                // back to the generic polyline.
                if (EndPointsMatch(points[0], points[points.Count - 1], this._worldDraw.SourceEntity as Curve))
                {
                    Ellipse ellipse = new Ellipse();
                    ellipse.CopyFrom(this._worldDraw.SourceEntity);
                    entToAdd = ellipse;
                }
                else
                {
                    bUseBaseClassImpl = true;
                }
            }
            else if (this._worldDraw.SourceEntity is Spline)
            {
                if (EndPointsMatch(points[0], points[points.Count - 1], this._worldDraw.SourceEntity as Curve))
                {
                    Spline entSpline = new Spline();
                    entSpline.CopyFrom(this._worldDraw.SourceEntity);
                    entToAdd = entSpline;
                }
                else
                {
                    bUseBaseClassImpl = true;
                }
            }
            else if (points.Count == 2)
            {
                // Any other two-point call becomes a Line.
                entToAdd = new Line(points[0], points[1]);
            }
            else
            {
                bUseBaseClassImpl = true;
            }

            if (bUseBaseClassImpl)
            {
                Plane pl;
                // Points lying in one plane become a lightweight polyline in that plane; otherwise
                // a 3D polyline keeps them as given.
                if (new PolylineCurve3d(points).IsPlanar(out pl))
                {
                    Polyline pline = new Polyline(points.Count);

                    pline.Normal = pl.Normal;
                    // Elevation is the plane's offset along its normal. The plane is then rebuilt
                    // through origin plus normal times elevation, so Convert2d yields coordinates
                    // in that plane. Example: the plane z = 5 with normal +Z has the origin at
                    // signed distance -5, giving elevation 5 and a plane through (0,0,5).
                    pline.Elevation = -pl.GetSignedDistanceTo(Point3d.Origin);

                    pl.Set(Point3d.Origin + (pline.Normal * pline.Elevation), pline.Normal);

                    for (int i = 0; i < points.Count; i++)
                    {
                        pline.AddVertexAt(i, points[i].Convert2d(pl), 0, -1, -1);
                    }

                    if (bAddLastPoint)
                    {
                        pline.Closed = true;
                    }

                    entToAdd = pline;
                }
                else
                {
                    Polyline3d pl3d = new Polyline3d(Poly3dType.SimplePoly, points, false);
                    if (bAddLastPoint)
                    {
                        pl3d.Closed = true;
                    }
                    entToAdd = pl3d;
                }
            }

            // Every branch, directly or through the fallback, has set entToAdd before it is
            // transformed and appended.
            TransformEntity(entToAdd);
            _ingredients.Append(entToAdd);
            return false;
        }

        public override bool Polyline(
            Polyline srcpl,
            int fromIndex, int segments)
        {
            // Only a call for the whole polyline, with both fromIndex and segments zero, is
            // handled; any other range throws NotImplemented.
            if (fromIndex != 0 || segments != 0)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotImplemented);
            }

            int nVertCount = srcpl.NumberOfVertices;
            // Fewer than two vertices returns true with nothing appended.
            if (nVertCount < 2)
                return true;

            {
                // Copies each vertex's bulge and widths along with the closed flag, linetype
                // generation, elevation, thickness and normal, so arcs and widths are kept rather
                // than split into points.
                Polyline pl = new Polyline(nVertCount);
                for (int i = 0; i < nVertCount; i++)
                {
                    Point2d v = srcpl.GetPoint2dAt(i);
                    double bulge = srcpl.GetBulgeAt(i);
                    double startWidth = srcpl.GetStartWidthAt(i);
                    double endWidth = srcpl.GetEndWidthAt(i);
                    pl.AddVertexAt(i, v, bulge, startWidth, endWidth);
                }
                pl.Closed = srcpl.Closed;
                pl.Plinegen = srcpl.Plinegen;
                pl.Elevation = srcpl.Elevation;
                pl.Thickness = srcpl.Thickness;
                pl.Normal = srcpl.Normal;
                TransformEntity(pl);
                _ingredients.Append(pl);
            }

            return false;
        }

        public override bool Polypoint(
            Point3dCollection points,
            Vector3dCollection normals,
            IntPtrCollection subentityMarkers)
        {
            // Points are not captured; the method returns false with nothing appended.
            return false;
        }

        public override void PopClipBoundary()
        {
            // Clip boundaries are not tracked, so popping one does nothing, matching
            // PushClipBoundary.
            return;
        }

        public override bool PopModelTransform()
        {
            // Popping an empty stack is ignored and still reports true.
            if (this._transformStack.Count > 0)
                this._transformStack.Pop();
            return true;
        }

        public override bool PushClipBoundary(ClipBoundary boundary)
        {
            return false;
        }

        public override bool PushModelTransform(Matrix3d matrix)
        {
            // The new cumulative matrix is the previous cumulative times the pushed one, so the
            // newest push applies first. Example: push a translation by (10,0,0), then a scale by
            // 2. The point (1,0,0) scales to (2,0,0), then moves to (12,0,0).
            if (this._transformStack.Count > 0)
                this._transformStack.Push(new MatrixPair(matrix, this._transformStack.Peek().xtm * matrix));
            else
                this._transformStack.Push(new MatrixPair(matrix, matrix));
            return true;
        }

        public override bool PushModelTransform(
            Vector3d normal)
        {
            // The normal becomes a plane-to-world matrix and is stacked like any other push, so it
            // needs a matching PopModelTransform.
            Matrix3d mat = Matrix3d.PlaneToWorld(normal);
            if (this._transformStack.Count > 0)
                this._transformStack.Push(new MatrixPair(mat, this._transformStack.Peek().xtm * mat));
            else
                this._transformStack.Push(new MatrixPair (mat, mat));
            return true;
        }

        public override bool Ray(Point3d point1, Point3d point2)
        {
            Ray ray = new Ray();
            ray.BasePoint = point1;
            ray.SecondPoint = point2;
            // The base and second points fix the ray's origin and direction before the model
            // transform moves both.
            ray.TransformBy(ModelToWorldTransform);
            _ingredients.Append(ray);
            return false;
        }

        public override bool Shell(
            Point3dCollection points, 
            IntegerCollection faces, 
            EdgeData edgeData, 
            FaceData faceData, 
            VertexData vertexData, 
            bool bAutoGenerateNormals)
        {
            // A shell needs at least three points and at least one face entry of a count plus
            // three indices; otherwise the method returns true with nothing appended.
            if (points.Count < 3 || faces.Count < 4)
                return true;

            bool bFilled = _worldDraw.SubEntityTraits.FillType == FillType.FillAlways;

            // When supplied, edge visibility holds one byte per face edge in face order. Without
            // it every edge counts as visible.
            byte[] edgeVis = edgeData != null ? edgeData.GetVisibility() : null;
            bool bEdgesVisFlag = (edgeVis != null);

            // Traverse faces.

            int nextPolyIndex = 0;
            int nNumVertices;
            int visIndex = 0;

            // faces is a flat list of a vertex count followed by that many point indices,
            // repeated; the count's sign is dropped. Example: 3,0,1,2,4,0,2,3,4 gives a triangle
            // on points 0,1,2 and a quad on points 0,2,3,4.
            while (nextPolyIndex < faces.Count)
            {
                // Number of vertices in this face
                nNumVertices = System.Math.Abs(faces[nextPolyIndex]);

                nextPolyIndex++;

                if (nNumVertices == 3)
                {
                    // Filled triangles and quads become Solids; outline ones become Faces carrying
                    // the edge visibility.
                    if (bFilled)
                    {
                        Solid s = new Solid(
                            points[faces[nextPolyIndex]],
                            points[faces[nextPolyIndex + 1]],
                            points[faces[nextPolyIndex + 2]]);
                        s.TransformBy(ModelToWorldTransform);
                        _ingredients.Append(s);
                    }
                    else
                    {
                        // The triangle's first two edge flags come from the array, the third slot
                        // is passed false, and the fourth slot takes the triangle's third edge
                        // flag.
                        Face f = new Face(
                            points[faces[nextPolyIndex]],
                            points[faces[nextPolyIndex + 1]],
                            points[faces[nextPolyIndex + 2]],
                            bEdgesVisFlag ? edgeVis[visIndex] != 0 : true,
                            bEdgesVisFlag ? edgeVis[visIndex + 1] != 0 : true,
                            false,
                            bEdgesVisFlag ? edgeVis[visIndex + 2] != 0 : true);
                        f.TransformBy(ModelToWorldTransform);
                        _ingredients.Append(f);
                    }
                }
                else if (nNumVertices == 4)
                {
                    if (bFilled)
                    {
                        Solid s = new Solid(
                            points[faces[nextPolyIndex]],
                            points[faces[nextPolyIndex + 1]],
                            points[faces[nextPolyIndex + 2]],
                            points[faces[nextPolyIndex + 3]]);
                        s.TransformBy(ModelToWorldTransform);
                        _ingredients.Append(s);
                    }
                    else
                    {
                        Face f = new Face(
                            points[faces[nextPolyIndex]],
                            points[faces[nextPolyIndex + 1]],
                            points[faces[nextPolyIndex + 2]],
                            points[faces[nextPolyIndex + 3]],
                            bEdgesVisFlag ? edgeVis[visIndex] != 0 : true,
                            bEdgesVisFlag ? edgeVis[visIndex + 1] != 0 : true,
                            bEdgesVisFlag ? edgeVis[visIndex + 2] != 0 : true,
                            bEdgesVisFlag ? edgeVis[visIndex + 3] != 0 : true);
                        f.TransformBy(ModelToWorldTransform);
                        _ingredients.Append(f);
                    }
                }
                else if (nNumVertices > 4)
                {
                    // Faces of five or more vertices become outline lines even when filled: one
                    // per visible edge, with the last edge wrapping back to the first vertex.
                    for (int i = 0; i < nNumVertices; i++)
                    {
                        if (!bEdgesVisFlag || edgeVis[visIndex + i] != 0)
                        {
                            Line ln = null;
                            if (i < nNumVertices - 1)
                            {
                                ln = new Line(
                                    points[faces[nextPolyIndex + i]],
                                    points[faces[nextPolyIndex + i + 1]]);
                            }
                            else
                            {
                                ln = new Line(
                                    points[faces[nextPolyIndex + i]],
                                    points[faces[nextPolyIndex]]);
                            }
                            ln.TransformBy(ModelToWorldTransform);
                            _ingredients.Append(ln);
                        }
                    }
                }

                // Increment to skip over the visibility flags corresponding
                // the current face
                nextPolyIndex += nNumVertices;
                // Both cursors advance by the vertex count, keeping the visibility cursor aligned
                // with the next face's edges. Faces of one or two vertices emit nothing but still
                // advance them.
                visIndex += nNumVertices;

            }
            return false;
        }

        public override bool Text(
            Point3d position,
            Vector3d normal,
            Vector3d direction,
            string message,
            bool raw,
            TextStyle textStyle)
        {
            Entity ent = null;
            string textStyleName = textStyle.StyleName;

            // ConversionSettings may be null, in which case text is never forced to MText.
            CustomObjectConversionSettings settings = Engine.Instance().ConversionSettings;
            bool bTreatDBTextAsMText = settings != null && settings.TreatTextAsMText;
            // A DBText source always stays DBText; the MText conversion applies only to text from
            // other sources.
            bool bTreatDBTextAsMTextNoncircular = !(this._worldDraw.SourceEntity is DBText) && bTreatDBTextAsMText;

            // Local helper: resolve the textstyle name, creating the record when it is missing.
            Func<string> FindTextStyleName = () =>
            {
                // With no source entity the style's own name is used. Otherwise a matching text
                // style record is looked up, or created, in the source's database. An empty string
                // results when no record is available, and an empty name is never appended.
                if (_worldDraw.SourceEntity == null)
                {
                    return textStyle.StyleName;
                }

                TextStyleTableRecord record = DatabaseUtilities.FindCorrespondingTextStyleTableRecord(textStyle,
                                                                                        _worldDraw.SourceEntity.Database);
                if (record == null)
                {
                    record = DatabaseUtilities.CreateTextStyleTableRecord(textStyle, _worldDraw.SourceEntity.Database);
                }

                if (DebugUtil.Verify(record != null))
                {
                    return record.Name;
                }

                return string.Empty;
            };
           
            // MText is produced for an MText source, or when the conversion setting is on and the
            // source is not DBText.
            if (this._worldDraw.SourceEntity is MText || bTreatDBTextAsMTextNoncircular)
            {
                MText srcMText = this._worldDraw.SourceEntity as MText;
                MText mtext = new MText();
                ent = mtext;

                mtext.Annotative = AnnotativeStates.True;

                mtext.Normal = normal;
                // An MText source supplies the contents with field codes, the attachment, the
                // location and the direction, so the rebuilt MText follows the source rather than
                // the message, position and direction passed in.
                if (srcMText != null)
                {
                    mtext.Contents = srcMText.getMTextWithFieldCodes();
                }
                else
                {
                    mtext.Contents = message;
                }

                if (srcMText != null)
                {
                    mtext.Attachment = srcMText.Attachment;
                    mtext.Location = srcMText.Location;
                }
                else
                {
                    // Without an MText source the text is anchored by its bottom-left corner at
                    // the passed position and runs along the passed direction.
                    mtext.Attachment = AttachmentPoint.BottomLeft;
                    mtext.Location = position;
                }

                if (srcMText != null)
                {
                    mtext.Direction = srcMText.Direction;
                }
                else
                {
                    mtext.Direction = direction;
                }

                // Height always comes from the passed text style, even when an MText source
                // exists.
                mtext.TextHeight = textStyle.TextSize;

                // A non-empty style name on the MText source wins. An MText source with an empty
                // name keeps textStyle.StyleName, and only a non-MText source triggers the lookup.
                if (srcMText != null && srcMText.TextStyleName != null && srcMText.TextStyleName.Length > 0)
                {
                    textStyleName = srcMText.TextStyleName;
                }
                if (srcMText == null)
                {
                    textStyleName = FindTextStyleName();
                }
            }
            else
            {
                DBText srcDBText = null;
                if (this._worldDraw.SourceEntity is DBText)
                {
                    srcDBText = this._worldDraw.SourceEntity as DBText;
                }
                DBText dbtext = new DBText();
                ent = dbtext;

                dbtext.Annotative = AnnotativeStates.True;

                // Left and baseline alignment keep Position as the insertion point without
                // alignment adjustment.
                dbtext.HorizontalMode = TextHorizontalMode.TextLeft;
                dbtext.VerticalMode = TextVerticalMode.TextBase;

                dbtext.Position = position;
                dbtext.Normal = normal;

                // Acos of the unit direction's X gives an angle from 0 to π, and a negative Y
                // mirrors it into the lower half. Example: direction (0,-1) gives π/2, then 2π -
                // π/2 = 3π/2.
                dbtext.Rotation = Math.Acos(direction.GetNormal().X);
                if (direction.GetNormal().Y < 0.0)
                {
                    dbtext.Rotation = (Math.PI * 2) - dbtext.Rotation;
                }

                dbtext.TextString = message;
                // Height, obliquing angle and width factor all come from the text style.
                dbtext.Height = textStyle.TextSize;
                dbtext.Oblique = textStyle.ObliquingAngle;
                dbtext.WidthFactor = textStyle.XScale;

                // Prefers a non-empty style name on a DBText source; otherwise the name is
                // resolved, or a record created, from textStyle.
                if (srcDBText != null && srcDBText.TextStyleName != null && srcDBText.TextStyleName.Length > 0)
                {
                    textStyleName = srcDBText.TextStyleName;
                }
                else
                {
                    textStyleName = FindTextStyleName();
                }
            }

            // The style name is recorded as a separate TextStyle ingredient ahead of the entity;
            // the entity itself gets no style assigned here.
            if (textStyleName != null && textStyleName.Length > 0)
            {
                _ingredients.Append(textStyleName, ObjectIngredient.IngType.TextStyle);
            }

            // Transformed directly, not through TransformEntity, so a transform failure is not
            // caught here.
            ent.TransformBy(ModelToWorldTransform);
            _ingredients.Append(ent);

            return false;
        }

        public override bool Text(
            Point3d position,
            Vector3d normal,
            Vector3d direction,
            double height,
            double width,
            double oblique,
            string message)
        {
            // This overload takes height, width factor and obliquing angle explicitly and computes
            // the rotation the same way as the style-based overload.
            DBText dbtext = new DBText();

            dbtext.Annotative = AnnotativeStates.True;

            dbtext.HorizontalMode = TextHorizontalMode.TextLeft;
            dbtext.VerticalMode = TextVerticalMode.TextBase;

            dbtext.Position = position;
            dbtext.Normal = normal;

            dbtext.Rotation = Math.Acos(direction.GetNormal().X);
            if (direction.GetNormal().Y < 0.0)
            {
                dbtext.Rotation = (Math.PI * 2) - dbtext.Rotation;
            }

            dbtext.Height = height;
            dbtext.WidthFactor = width;
            dbtext.Oblique = oblique;

            dbtext.TextString = message;

            // The style name is taken only from a DBText or MText source and is never looked up or
            // created. Without such a source, no style ingredient is appended.
            string textStyleName = null;
            if (this._worldDraw.SourceEntity is DBText)
            {
                DBText dbt = this._worldDraw.SourceEntity as DBText;
                if (dbt != null)
                {
                    textStyleName = dbt.TextStyleName;
                }
            }
            else if (this._worldDraw.SourceEntity is MText)
            {
                MText mt = this._worldDraw.SourceEntity as MText;
                if (mt != null)
                {
                    textStyleName = mt.TextStyleName;
                }
            }
            if (textStyleName != null && textStyleName.Length > 0)
            {
                _ingredients.Append(textStyleName, ObjectIngredient.IngType.TextStyle);
            }

            dbtext.TransformBy(ModelToWorldTransform);
            _ingredients.Append(dbtext);

            return false;
        }

        public override bool WorldLine(Point3d startPoint, Point3d endPoint)
        {
            // Appended without the model transform, unlike the other primitives.
            Line line = new Line(startPoint, endPoint);
            _ingredients.Append(line);
            return false;
        }

        public override bool Xline(
            Point3d point1,
            Point3d point2)
        {
            Xline xl = new Xline();
            xl.BasePoint = point1;
            xl.SecondPoint = point2;
            xl.TransformBy(ModelToWorldTransform);
            _ingredients.Append(xl);
            return false;
        }

        public override Matrix3d PushPositionTransform(
            PositionBehavior behavior,
            Point2d offset)
        {
            // Position, scale and orientation transforms push nothing onto _transformStack and
            // return a default Matrix3d, so they leave ModelToWorldTransform unchanged.
            return new Matrix3d();
        }

        public override Matrix3d PushPositionTransform(
            PositionBehavior behavior,
            Point3d offset)
        {
            return new Matrix3d();
        }

        public override Matrix3d PushScaleTransform(
            ScaleBehavior behavior,
            Point2d scale)
        {
            return new Matrix3d();
        }

        public override Matrix3d PushScaleTransform(
            ScaleBehavior behavior,
            Point3d scale)
        {
            return new Matrix3d();
        }

        public override Matrix3d PushOrientationTransform(
            OrientationBehavior behavior)
        {
            return new Matrix3d();
        }

        public override bool Image(Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32 imageSource, Autodesk.AutoCAD.Geometry.Point3d position, Autodesk.AutoCAD.Geometry.Vector3d u, Autodesk.AutoCAD.Geometry.Vector3d v)
        {
            // Images are not captured; nothing is appended.
            return false;
        }

        public override bool Image(Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32 imageSource, Autodesk.AutoCAD.Geometry.Point3d position, Autodesk.AutoCAD.Geometry.Vector3d u, Autodesk.AutoCAD.Geometry.Vector3d v, Autodesk.AutoCAD.GraphicsInterface.TransparencyMode transparencyMode)
        {
            return false; // not integrated
        }

        public override bool RowOfDots(int count, Autodesk.AutoCAD.Geometry.Point3d start, Autodesk.AutoCAD.Geometry.Vector3d step)
        {
            return false; // not integrated
        }

        public override bool EllipticalArc(Autodesk.AutoCAD.Geometry.Point3d center, Autodesk.AutoCAD.Geometry.Vector3d normal, double majorAxisLength, double minorAxisLength, double startDegreeInRads, double endDegreeInRads, double tiltDegreeInRads, Autodesk.AutoCAD.GraphicsInterface.ArcType arcType)
        {
            // Output is produced only for an Ellipse source, as a copy of the whole source entity.
            // The passed center, axes and angles are not used, and any other source appends
            // nothing.
            if (this._worldDraw.SourceEntity is Ellipse)
            {
                Ellipse ellipse = new Ellipse();
                ellipse.CopyFrom(this._worldDraw.SourceEntity);
                TransformEntity(ellipse);
                _ingredients.Append(ellipse);
            }
            return false;
        }

        public override bool PolyPolygon(Autodesk.AutoCAD.Geometry.UInt32Collection numPolygonPositions, Autodesk.AutoCAD.Geometry.Point3dCollection polygonPositions, Autodesk.AutoCAD.Geometry.UInt32Collection numPolygonPoints, Autodesk.AutoCAD.Geometry.Point3dCollection polygonPoints, Autodesk.AutoCAD.Colors.EntityColorCollection outlineColors, Autodesk.AutoCAD.GraphicsInterface.LinetypeCollection outlineTypes, Autodesk.AutoCAD.Colors.EntityColorCollection fillColors, Autodesk.AutoCAD.Colors.TransparencyCollection fillOpacities)
        {
            return false; // not integrated
        }

        public override bool Polyline(Autodesk.AutoCAD.GraphicsInterface.Polyline polylineObj)
        {
            return false; // not integrated
        }

        public override bool PolyPolyline(Autodesk.AutoCAD.GraphicsInterface.PolylineCollection polylines)
        {
            return false; // not integrated
        }

        public override bool OwnerDraw(Autodesk.AutoCAD.GraphicsInterface.GdiDrawObject gdiDrawObject, Autodesk.AutoCAD.Geometry.Point3d position, Autodesk.AutoCAD.Geometry.Vector3d u, Autodesk.AutoCAD.Geometry.Vector3d v)
        {
            return false; // not integrated
        }

        public override bool Edge(Autodesk.AutoCAD.Geometry.Curve2dCollection e)
        {
            return false; // not integrated
        }

        public override bool Curve(Autodesk.AutoCAD.Geometry.Curve3d curve3d)
        {
            return false; // not integrated
        }

        private void CreateFilledCircle(Point3d center, double radius, Vector3d normal)
        {
            // A filled disk is a closed two-vertex polyline whose two bulge-1 segments form half
            // circles with a diameter equal to the radius, drawn with a width equal to the radius.
            // Example: radius 10 puts the vertices 5 either side of the center, giving a
            // centerline radius of 5 and a band of width 10 that spans 0 to 10.
            double d = radius / 2.0;
            Polyline pline = new Polyline(2);
            pline.Closed = true;
            pline.Plinegen = true;
            pline.Normal = normal;
            pline.ConstantWidth = radius;

            pline.AddVertexAt(0, new Point2d(center.X - d, center.Y), 1, -1, -1);
            pline.AddVertexAt(1, new Point2d(center.X + d, center.Y), 1, -1, -1);

            pline.TransformBy(ModelToWorldTransform);
            _ingredients.Append(pline);
        }

        private void CreateFilledSectorArc(Point3d center, Point3d startPoint, Point3d endPoint, double radius, Vector3d normal, double sweepAngle)
        {
            // The sector is one open arc segment at half the radius, widened by the full radius so
            // the band reaches from the center to the rim. Example: center (0,0), start (10,0) and
            // end (0,10) give vertices (5,0) and (0,5) with width 10.
            Polyline pline = new Polyline(2);
            pline.Closed = false;

            pline.Normal = normal;
            // The elevation comes from the start point's Z, while the vertices use only X and Y.
            pline.Elevation = startPoint.Z;
            pline.ConstantWidth = radius;
            pline.Plinegen = false;

            Point2d start = new Point2d((startPoint.X + center.X) / 2, (startPoint.Y + center.Y) / 2);

            pline.AddVertexAt(0, start, 0, -1, -1);

            Point2d end = new Point2d((center.X + endPoint.X) / 2.0, (center.Y + endPoint.Y) / 2.0);

            pline.AddVertexAt(1, end, 0, -1, -1);

            //dblB is the value to be stored in Bulge
            double dblB = Math.Tan(sweepAngle / 4);
            // The bulge is the tangent of a quarter of the included angle. A sweep of π/2 gives
            // tan(π/8) ≈ 0.414, and a sweep of π gives 1.
            pline.SetBulgeAt(0, dblB);

            pline.TransformBy(ModelToWorldTransform);
            _ingredients.Append(pline);
        }

        private void CreateFilledSectorArc(Point3d center, double radius, Vector3d normal, Vector3d startVector, double sweepAngle)
        {
            // Make sure we get the correct start point (taking into account potential non identity matrix3ds)
            Point3d startPoint = (center + startVector);

            // Get the end point on the arc.
            Point3d middlePoint = startPoint.RotateBy(sweepAngle, normal, center);
            // The end point is the start point rotated by the sweep about the normal through the
            // center. Both points are passed to the point-based overload.
            CreateFilledSectorArc(center, startPoint, middlePoint, radius, normal, sweepAngle);
        }

        /// <summary>
        /// Step angle in radians used to count chord-fill triangles: the sweep is split into
        /// floor(sweep / step) equal pieces, each at least one step unless the sweep itself is
        /// shorter.
        /// </summary>
        private const double m_dblCircleDraw = 0.08726646259971647;

        private void CreateFilledChordArc(Point3d center, Point3d startPoint, double startAngle, double endAngle, Vector3d normal)
        {
            // The chord fill is a fan of Solid triangles between successive arc points and a
            // shared drawCenter. Example: a sweep of 1.0 radian gives num = 11 pieces of about
            // 0.0909 radians each.
            double fLength = Math.Abs(endAngle - startAngle);
            //
            // A Solid filled chord segment is composed of a pie using elbows. 
            // Since the elbow only handle 45 degrees or less, we need to find the necessary
            // number of elbow pieces to complete a piece of pie equal to the requested sweep
            //
            // Draw the requested chord solid in smaller sections
            //
            // Compute the smaller section sweep
            // Compute the number of pieces of pie required
            double dblAngle = 0;
            int num = 0;
            Point3d drawCenter = new Point3d();
            bool bHalfCircle = false;

            // At a half turn or more, the fan is centred on the arc center and flagged so that
            // SolidFilledAngle adds one more triangle.
            if (fLength >= Math.PI)
            {
                //Make sure that we draw a full circle if the sweepAngle is large enough
                num = (int)(fLength / m_dblCircleDraw);
                dblAngle = fLength / num;
                drawCenter = center;
                bHalfCircle = true;
            }
            else
            {
                //Make sure that we draw a full circle if the sweepAngle is large enough
                num = (int)(fLength / m_dblCircleDraw);
                // A sweep shorter than one step still gets a single triangle.
                if (num == 0)
                    num = 1;

                dblAngle = fLength / num;

                // make sure we get the correct endpoint with any matrix 3d
                Point3d endPoint = startPoint.RotateBy(fLength, normal, center);

                // need to get  apoint snapped to the angle center mid between the start and end points
                drawCenter = new Point3d((startPoint.X + endPoint.X) / 2.0,
                                                (startPoint.Y + endPoint.Y) / 2.0,
                                                (startPoint.Z + endPoint.Z) / 2.0);
            }

            // Below a half turn, drawCenter is the midpoint of the chord between start and end, so
            // the fan fills only the segment between chord and arc rather than a pie.
            SolidFilledAngle(dblAngle, num, center, startPoint, drawCenter, normal, bHalfCircle);
        }

        /// <summary>
        /// lastPoint starts as the arc end after num steps of angle, which equals the full sweep.
        /// In half-circle mode, one extra triangle joins drawCenter, the start and that end before
        /// the fan. Each loop pass then rotates the previous arc point by angle about the normal
        /// through center and fills the triangle to drawCenter, so num triangles cover the sweep.
        /// </summary>
        private void SolidFilledAngle(double angle, int num, Point3d center, Point3d start, Point3d drawCenter, Vector3d normal, bool bHalfCircle)
        {
            // Get the last point on the section, with the full angle, used to calculate lastpoint

            // Make sure we get the correct endpoint with any matrix 3d
            Point3d lastPoint = start.RotateBy(angle * num, normal, center);

            // For the half circle we must draw what we have missed with the int parth of the division
            if (bHalfCircle)
            {
                // Every point is defined as a solid with two other points in the arc and the drawCenter                           
                Solid solid = new Solid(drawCenter,
                                start,
                                lastPoint);
                solid.TransformBy(ModelToWorldTransform);
                _ingredients.Append(solid);
            }

            // Initialize the next point with the first one.
            Point3d nextPoint = start;

            // Now draw the required number of elbows using the computed angle
            for (int i = 0; i < num; i++)
            {
                // Make sure we get the correct endpoint with any matrix 3d
                lastPoint = nextPoint.RotateBy(angle, normal, center);

                // Every point is defined as a solid with two other points in the arc and the drawCenter
                Solid solid = new Solid(drawCenter,
                                nextPoint,
                                lastPoint);
                // Each fan triangle is moved by the current model transform before being appended.
                solid.TransformBy(ModelToWorldTransform);
                _ingredients.Append(solid);

                //Store the lastpoint in nextpoint
                nextPoint = lastPoint;
            }
            return;
        }

        /// <summary>
        /// Applies the current model transform. An AutoCAD runtime exception from TransformBy is
        /// caught and dropped, leaving the entity as built, and callers append it either way.
        /// </summary>
        private void TransformEntity(Entity ent)
        {
            try
            {
                ent.TransformBy(ModelToWorldTransform);
            }
            catch (Autodesk.AutoCAD.Runtime.Exception se)
            {
                // ignore.
                var es = se.ErrorStatus;
            }
        }

        /// <summary>
        /// Extents are not recorded.
        /// </summary>
        public override void SetExtents(Extents3d extents)
        {
        }

        public override void StartAttributesSegment()
        {
        }

        /// <summary>
        /// Called from Polygon with indices at least two apart; closer indices throw
        /// InvalidOperationException.
        /// </summary>
        private void Polygon(Point3dCollection points, int start, int end)
        {
            if (end - start < 2)
                throw new System.InvalidOperationException();//not enough points for generating a polygon

            // Exactly three points make one triangular Solid. Otherwise, because Solid corners
            // three and four are linked crosswise, passing end before end-1 gives the
            // quadrilateral start, start+1, end-1, end.
            if (end - start == 2)
            { //1 solid needed
                Solid solid = new Solid(points[start], points[start + 1], points[end]);
                solid.TransformBy(ModelToWorldTransform);
                _ingredients.Append(solid);
                return;
            }

            //default: solid
            Solid Solid = new Solid(points[start], points[start + 1], points[end], points[end - 1]);
            Solid.TransformBy(ModelToWorldTransform);
            _ingredients.Append(Solid);
        }
    }
}
