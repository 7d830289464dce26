/*
 * Decides how an entity lies against a boundary. Lines, arcs and circles that cross a closed
 * straight-edged polyline are cut into the pieces that lie inside it. Trim first calls
 * CheckContainment, which resets the state and settles outside or inside from the bounding boxes
 * alone; only an entity left on the boundary goes on to the cutting step. There, each crossing
 * with a boundary edge becomes a parameter between 0 and 1 along the entity. InsideSpans keeps the
 * spans whose midpoint passes the even-odd test in IsInside, and each kept span becomes a new Line
 * or Arc in _trimmedResults. The three fields carry the result to the caller until the next check,
 * and the Trimmer disposes the pieces it still holds when it is disposed.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using ModuleLoading;

namespace Autodesk.AutoCAD.ExportLayout
{
    public sealed partial class Trimmer : IDisposable
    {
        private enum Containment
        {
            InsideBoundary,
            OnBoundary,
            OutsideBoundary
        }

        /// <summary>
        /// True when the containment or the pieces are exact: after a box decision or a finished
        /// line, arc or circle cut. False for any other entity left on the boundary.
        /// </summary>
        private bool _trimSucceeded;

        private Containment _containment;

        /// <summary>
        /// Pieces made by Trim; this Trimmer owns them and disposes whatever is still here in
        /// ReleaseTrimmedResults.
        /// </summary>
        private DBObjectCollection? _trimmedResults;

        public bool HasAccurateResults => _trimSucceeded;

        public DBObjectCollection? TrimResultObjects => _trimmedResults;

        public bool EntityCompletelyInside => _containment == Containment.InsideBoundary;

        public bool EntityOnBoundary => _containment == Containment.OnBoundary;

        public bool EntityCompletelyOutside => _containment == Containment.OutsideBoundary;

        /// <summary>
        /// Resets to on boundary and not accurate, then lets the box check decide. Example: an
        /// entity box (0,0)–(1,1) against a boundary box (2,2)–(5,5) is outside, and (3,3)–(4,4) is
        /// inside; anything overlapping an edge of the boundary box stays on the boundary.
        /// </summary>
        public void CheckContainment(Entity? ent, Entity? boundary)
        {
            _trimmedResults.Clear();
            _trimSucceeded = false;
            _containment = Containment.OnBoundary;
            Containment num = CheckBoundingBoxContainment(ent, boundary);
            if (num == Containment.OutsideBoundary)
            {
                _trimSucceeded = true;
                _containment = Containment.OutsideBoundary;
            }
            else if (num == Containment.InsideBoundary)
            {
                _trimSucceeded = true;
                _containment = Containment.InsideBoundary;
            }
        }

        private void ReleaseTrimmedResults()
        {
            // The null check, together with the null assignment below, makes a second Dispose do
            // nothing.
            if (_trimmedResults != null)
            {
                for (int i = 0; i < _trimmedResults.Count; i++)
                {
                    DBObject val = _trimmedResults[i];
                    if (val != null)
                    {
                        val.Dispose();
                    }
                }
                _trimmedResults.Dispose();
                _trimmedResults = null;
            }
        }

        protected void Dispose(bool disposing)
        {
            if (disposing)
            {
                ReleaseTrimmedResults();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }

        public Trimmer()
        {
            _trimSucceeded = false;
            _containment = Containment.InsideBoundary;
            _trimmedResults = new DBObjectCollection();
        }
    
        /// <summary>
        /// Trims the entity to the closed boundary outline. The bounding boxes decide first; an
        /// entity across the boundary that is a line, an arc or a circle is cut where it crosses
        /// the outline, and the pieces inside become TrimResultObjects. Any other entity across
        /// the boundary has no accurate result, and the caller explodes it.
        /// </summary>
        public void Trim(Entity? ent, Entity? boundary)
        {
            CheckContainment(ent, boundary);
            // Null when the boundary is not a closed polyline of straight segments; then the box
            // decision is the final answer.
            Point2d[] outline = Outline(boundary);
            // Entities already decided by the boxes, and boundaries without an outline, keep what
            // CheckContainment set.
            if (!EntityOnBoundary || outline == null)
            {
                return;
            }
            var inside = new List<Tuple<double, double>>();
            if (ent is Line line)
            {
                Point3d a = line.StartPoint, b = line.EndPoint;
                // Pieces are found in the line's own parameter t, which is 0 at StartPoint and 1
                // at EndPoint, so both ends are always cuts. Only X and Y take part in the
                // crossing tests.
                var cuts = new List<double> { 0.0, 1.0 };
                for (int i = 0; i < outline.Length; i++)
                {
                    Point2d p = outline[i], q = outline[(i + 1) % outline.Length];
                    // d is the 2D cross product of the line and edge directions; near zero means
                    // they are parallel, and such an edge adds no cut.
                    double d = (b.X - a.X) * (q.Y - p.Y) - (b.Y - a.Y) * (q.X - p.X);
                    if (Math.Abs(d) < 1e-12)
                    {
                        continue;
                    }
                    // t is the crossing along the line and u the crossing along the edge. Example:
                    // line (0,0)–(10,0) and edge (5,−1)–(5,1) give d = 20, t = 10/20 = 0.5 and u =
                    // 10/20 = 0.5, so the cut 0.5 is added. A t of exactly 0 or 1 is already a
                    // cut.
                    double t = ((p.X - a.X) * (q.Y - p.Y) - (p.Y - a.Y) * (q.X - p.X)) / d;
                    double u = ((p.X - a.X) * (b.Y - a.Y) - (p.Y - a.Y) * (b.X - a.X)) / d;
                    if (t > 0 && t < 1 && u >= 0 && u <= 1)
                    {
                        cuts.Add(t);
                    }
                }
                inside = InsideSpans(cuts, t => IsInside(outline, a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t));
                foreach (var span in inside)
                {
                    _trimmedResults.Add(new Line(Along(a, b, span.Item1), Along(a, b, span.Item2)));
                }
            }
            else if (ent is Circle || ent is Arc)
            {
                Point3d c = ent is Circle circle ? circle.Center : ((Arc)ent).Center;
                double r = ent is Circle circle2 ? circle2.Radius : ((Arc)ent).Radius;
                // A circle is treated as an arc starting at angle 0 with a full turn of sweep, so
                // t = 1 is the same point as t = 0.
                double start = ent is Arc arc ? arc.StartAngle : 0.0;
                double sweep = ent is Arc arc2 ? Sweep(arc2.StartAngle, arc2.EndAngle) : 2 * Math.PI;
                var cuts = new List<double> { 0.0, 1.0 };
                for (int i = 0; i < outline.Length; i++)
                {
                    Point2d p = outline[i], q = outline[(i + 1) % outline.Length];
                    double dx = q.X - p.X, dy = q.Y - p.Y, fx = p.X - c.X, fy = p.Y - c.Y;
                    // Points p + u(q − p) at distance r from the centre solve qa·u² + qb·u + qc =
                    // 0. A negative discriminant means the edge's line misses the circle, and a
                    // near-zero qa means a zero-length edge.
                    double qa = dx * dx + dy * dy, qb = 2 * (fx * dx + fy * dy), qc = fx * fx + fy * fy - r * r;
                    double disc = qb * qb - 4 * qa * qc;
                    if (qa < 1e-24 || disc < 0)
                    {
                        continue;
                    }
                    foreach (double u in new[] { (-qb - Math.Sqrt(disc)) / (2 * qa), (-qb + Math.Sqrt(disc)) / (2 * qa) })
                    {
                        if (u >= 0 && u <= 1)
                        {
                            // The crossing's angle becomes a fraction of the sweep. Example: an
                            // arc from 0 with sweep π, crossed at angle π/2, gives Sweep(0, π/2) =
                            // π/2 and t = 0.5. A crossing at the start angle gives a full turn, so
                            // t ≥ 1 and it is dropped, since 0 is already a cut.
                            double t = Sweep(start, Math.Atan2(fy + u * dy, fx + u * dx)) / sweep;
                            if (t > 0 && t < 1)
                            {
                                cuts.Add(t);
                            }
                        }
                    }
                }
                inside = InsideSpans(cuts, t => IsInside(outline, c.X + r * Math.Cos(start + t * sweep), c.Y + r * Math.Sin(start + t * sweep)));
                // Example: inside spans [0, 0.25] and [0.75, 1] become the single span [0.75,
                // 1.25], one arc from start + 1.5π to start + 2.5π.
                if (ent is Circle && inside.Count == 2 && inside[0].Item1 == 0.0 && inside[1].Item2 == 1.0)
                {
                    // The piece across the start of a circle is one arc.
                    inside = new List<Tuple<double, double>> { Tuple.Create(inside[1].Item1, inside[0].Item2 + 1.0) };
                }
                foreach (var span in inside)
                {
                    _trimmedResults.Add(new Arc(c, ent is Circle circle3 ? circle3.Normal : ((Arc)ent).Normal, r, start + span.Item1 * sweep, start + span.Item2 * sweep));
                }
            }
            else
            {
                // Any other entity type keeps the on-boundary, not-accurate state that
                // CheckContainment set.
                return;
            }
            _trimSucceeded = true;
            // No inside span means the entity only crossed the box. One span covering 0 to 1 means
            // it lies wholly inside, so the single piece is dropped and the entity itself stands.
            if (inside.Count == 0)
            {
                _containment = Containment.OutsideBoundary;
            }
            else if (inside.Count == 1 && inside[0].Item1 == 0.0 && inside[0].Item2 == 1.0)
            {
                _trimmedResults.Clear();
                _containment = Containment.InsideBoundary;
            }
        }

        /// <summary>
        /// Counterclockwise angle from 'from' to 'to', in (0, 2π]. C#'s % keeps the dividend's
        /// sign, so a fix-up is needed: from 3π/2 to π/2 gives −π, then π. Equal angles give a full
        /// turn, 2π.
        /// </summary>
        private static double Sweep(double from, double to)
        {
            double a = (to - from) % (2 * Math.PI);
            return a <= 0 ? a + 2 * Math.PI : a;
        }

        private static Point3d Along(Point3d a, Point3d b, double t)
        {
            return new Point3d(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t, a.Z + (b.Z - a.Z) * t);
        }

        /// <summary>
        /// The spans between the sorted cuts whose middle is inside, adjacent ones joined.
        /// </summary>
        private static List<Tuple<double, double>> InsideSpans(List<double> cuts, Func<double, bool> inside)
        {
            // Sorts the caller's list in place; the midpoint alone decides each whole span.
            // Example: cuts {0, 1, 0.3, 0.7} sort to {0, 0.3, 0.7, 1}. With midpoints 0.15 and
            // 0.85 inside and 0.5 outside, the result is [0, 0.3] and [0.7, 1].
            cuts.Sort();
            var spans = new List<Tuple<double, double>>();
            for (int i = 0; i + 1 < cuts.Count; i++)
            {
                // Spans shorter than 1e-12 come from duplicate cuts, such as a crossing through a
                // boundary vertex found on both of its edges, and are skipped.
                if (cuts[i + 1] - cuts[i] < 1e-12 || !inside((cuts[i] + cuts[i + 1]) / 2))
                {
                    continue;
                }
                // A span starting where the previous one ended is joined to it. With cuts {0, 0.5,
                // 1} and both halves inside, as when the entity touches a vertex from inside, the
                // result is the single span [0, 1].
                if (spans.Count > 0 && Math.Abs(spans[spans.Count - 1].Item2 - cuts[i]) < 1e-12)
                {
                    spans[spans.Count - 1] = Tuple.Create(spans[spans.Count - 1].Item1, cuts[i + 1]);
                }
                else
                {
                    spans.Add(Tuple.Create(cuts[i], cuts[i + 1]));
                }
            }
            return spans;
        }

        /// <summary>
        /// The vertices of a closed polyline boundary of straight segments, else null.
        /// </summary>
        private static Point2d[] Outline(Entity? boundary)
        {
            // Only a closed lightweight polyline with at least three vertices qualifies.
            if (!(boundary is Polyline pline) || !pline.Closed || pline.NumberOfVertices < 3)
            {
                return null;
            }
            var points = new Point2d[pline.NumberOfVertices];
            for (int i = 0; i < points.Length; i++)
            {
                // Any bulged (that is, arc) segment makes the whole boundary unusable for cutting.
                if (pline.GetBulgeAt(i) != 0.0)
                {
                    return null;
                }
                points[i] = pline.GetPoint2dAt(i);
            }
            return points;
        }

        /// <summary>
        /// Even-odd test: a ray from (x, y) in +X toggles the result at each edge it crosses. The
        /// test (Yi &gt; y) != (Yj &gt; y) skips horizontal edges, so the division never has a zero
        /// denominator; points exactly on an edge may fall either way.
        /// </summary>
        private static bool IsInside(Point2d[] outline, double x, double y)
        {
            bool inside = false;
            for (int i = 0, j = outline.Length - 1; i < outline.Length; j = i++)
            {
                if ((outline[i].Y > y) != (outline[j].Y > y)
                    && x < (outline[j].X - outline[i].X) * (y - outline[i].Y) / (outline[j].Y - outline[i].Y) + outline[i].X)
                {
                    inside = !inside;
                }
            }
            return inside;
        }

        /// <summary>
        /// Outside when the boxes are apart, inside when the entity's box is within the
        /// boundary's, else on the boundary; an entity without extents counts as on it.
        /// </summary>
        private Containment CheckBoundingBoxContainment(Entity? ent, Entity? boundary)
        {
            // Compares X and Y only. Boxes that just touch are not apart, since those tests are
            // strict. Inside is judged against the boundary's box alone, not its outline.
            Extents3d e, b;
            try
            {
                e = GeometricExtentsCalculator.GetGeometricExtents(ent);
                b = boundary.GeometricExtents;
            }
            catch (Autodesk.AutoCAD.Runtime.Exception)
            {
                // An entity whose extents cannot be computed is left on the boundary with no
                // accurate result.
                return Containment.OnBoundary;
            }
            if (e.MinPoint.X > b.MaxPoint.X || e.MaxPoint.X < b.MinPoint.X || e.MinPoint.Y > b.MaxPoint.Y || e.MaxPoint.Y < b.MinPoint.Y)
            {
                return Containment.OutsideBoundary;
            }
            if (e.MinPoint.X >= b.MinPoint.X && e.MaxPoint.X <= b.MaxPoint.X && e.MinPoint.Y >= b.MinPoint.Y && e.MaxPoint.Y <= b.MaxPoint.Y)
            {
                return Containment.InsideBoundary;
            }
            return Containment.OnBoundary;
        }
}
}
