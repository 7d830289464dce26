/*
 * Lets viewport-level drawing reuse the world geometry: almost every primitive, including
 * clip-boundary and model-transform pushes and pops, goes unchanged to the shared GiWorldGeometry,
 * and its success flag is returned as is. Draw handles nested drawables by giving them the world
 * draw's traits and running their world drawing, then their viewport drawing only if world drawing
 * says it is needed. PolygonEye and PolylineEye take eye-coordinate points, convert them in place
 * to world coordinates through the viewport's eye-to-world matrix, and pass them to the
 * world-space Polygon or Polyline. Transform queries also come from the world geometry, so both
 * objects agree on the current model-to-world matrix.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.ExportLayout;

// --- GiViewportGeometry ---
// Viewport geometry that forwards its primitives to the world geometry.

internal sealed class GiViewportGeometry : ViewportGeometry
{
    /// <summary>
    /// Receives every forwarded primitive and is the only source of the model-to-world matrix read
    /// by both transform properties.
    /// </summary>
    private GiWorldGeometry _worldGeometry;
    /// <summary>
    /// Its WorldDraw provides the traits and draw context for nested drawables in Draw, and it is
    /// the argument passed to a drawable's ViewportDraw.
    /// </summary>
    private GiViewportDraw  _viewportDraw;
    /// <summary>
    /// Supplies the eye-to-world matrix and the view direction used only by the eye-coordinate
    /// methods at the end of the class.
    /// </summary>
    private GiViewport      _giViewport;
    private Stack<MatrixPair> _transformStack;

    public GiViewportGeometry(GiViewportDraw vpdraw, GiWorldGeometry worldGeom, GiViewport givp)
    {
        _worldGeometry = worldGeom;
        _viewportDraw  = vpdraw;
        _giViewport    = givp;
        _transformStack = new Stack<MatrixPair>();
    }

    // ── ViewportGeometry required overrides ──────────────────────────────────

    public override Matrix3d ModelToWorldTransform => _worldGeometry.ModelToWorldTransform;

    /// <summary>
    /// The inverse is recomputed on every read, so it always reflects the matrix the world geometry
    /// reports at that moment rather than a cached copy.
    /// </summary>
    public override Matrix3d WorldToModelTransform =>
        _worldGeometry.ModelToWorldTransform.Inverse();

    // ── Geometry overrides : circle ──────────────────────────────────────────

    public override bool Circle(Point3d center, double radius, Vector3d normal)
    {
        // The circle and arc overloads need no viewport-specific handling: their arguments pass
        // straight through, and the world geometry's result is returned unchanged.
        return _worldGeometry.Circle(center, radius, normal);
    }

    public override bool Circle(Point3d firstPoint, Point3d secondPoint, Point3d thirdPoint)
    {
        return _worldGeometry.Circle(firstPoint, secondPoint, thirdPoint);
    }

    // ── Geometry overrides : arc ─────────────────────────────────────────────

    public override bool CircularArc(Point3d start, Point3d point, Point3d endingPoint, ArcType arcType)
    {
        return _worldGeometry.CircularArc(start, point, endingPoint, arcType);
    }

    public override bool CircularArc(Point3d center, double radius, Vector3d normal,
        Vector3d startVector, double sweepAngle, ArcType arcType)
    {
        return _worldGeometry.CircularArc(center, radius, normal, startVector, sweepAngle, arcType);
    }

    // ── Geometry overrides : drawable entity ─────────────────────────────────

    public override bool Draw(Drawable ent)
    {
        // The as cast yields null when the world draw's traits are not a DrawableTraits, and that
        // null is what SetAttributes then receives.
        DrawableTraits entTraits = _viewportDraw.WorldDraw.SubEntityTraits as DrawableTraits;
        ent.SetAttributes(entTraits);

        // A false result from WorldDraw means the drawable still needs viewport-dependent output,
        // so ViewportDraw runs only then, with this object's viewport draw. A true result skips
        // it.
        if (!ent.WorldDraw(_viewportDraw.WorldDraw))
            ent.ViewportDraw(_viewportDraw);

        // Reports success whatever the nested drawable's own draw calls returned, so a failed draw
        // is not passed on to the caller.
        return true;
    }

    // ── Geometry overrides : mesh ────────────────────────────────────────────

    public override bool Mesh(int rows, int columns, Point3dCollection points,
        EdgeData edgeData, FaceData faceData, VertexData vertexData, bool bAutoGenerateNormals)
    {
        return _worldGeometry.Mesh(rows, columns, points, edgeData, faceData, vertexData, bAutoGenerateNormals);
    }

    // ── Geometry overrides : polygon ─────────────────────────────────────────

    public override bool Polygon(Point3dCollection points)
    {
        return _worldGeometry.Polygon(points);
    }

    /// <summary>
    /// The count collections and the point collections are passed together untouched, so only the
    /// world geometry decides how the counts split the points into polygons.
    /// </summary>
    public override bool PolyPolygon(UInt32Collection numPolygonPositions, Point3dCollection polygonPositions,
        UInt32Collection numPolygonPoints, Point3dCollection polygonPoints,
        EntityColorCollection outlineColors, LinetypeCollection outlineTypes,
        EntityColorCollection fillColors, TransparencyCollection fillOpacities)
    {
        return _worldGeometry.PolyPolygon(numPolygonPositions, polygonPositions,
            numPolygonPoints, polygonPoints, outlineColors, outlineTypes, fillColors, fillOpacities);
    }

    // ── Geometry overrides : polyline ────────────────────────────────────────

    public override bool Polyline(Point3dCollection points, Vector3d normal, IntPtr subEntityMarker)
    {
        return _worldGeometry.Polyline(points, normal, subEntityMarker);
    }

    /// <summary>
    /// Draws a span of a database polyline, starting at fromIndex and covering the given number of
    /// segments. Any check on that range is left to the world geometry.
    /// </summary>
    public override bool Polyline(Autodesk.AutoCAD.DatabaseServices.Polyline value, int fromIndex, int segments)
    {
        return _worldGeometry.Polyline(value, fromIndex, segments);
    }

    public override bool Polyline(Autodesk.AutoCAD.GraphicsInterface.Polyline polylineObj)
    {
        return _worldGeometry.Polyline(polylineObj);
    }

    public override bool PolyPolyline(PolylineCollection polylines)
    {
        return _worldGeometry.PolyPolyline(polylines);
    }

    // ── Geometry overrides : misc ────────────────────────────────────────────

    public override bool Polypoint(Point3dCollection points, Vector3dCollection normals,
        IntPtrCollection subentityMarkers)
    {
        return _worldGeometry.Polypoint(points, normals, subentityMarkers);
    }

    public override void PopClipBoundary()
    {
        _worldGeometry.PopClipBoundary();
    }

    public override bool PopModelTransform()
    {
        return _worldGeometry.PopModelTransform();
    }

    /// <summary>
    /// Pushes and pops of clip boundaries and model transforms all land on the world geometry, so a
    /// push made here and a pop made there act on the same stack and must stay paired.
    /// </summary>
    public override bool PushClipBoundary(ClipBoundary boundary)
    {
        return _worldGeometry.PushClipBoundary(boundary);
    }

    public override bool PushModelTransform(Matrix3d matrix)
    {
        return _worldGeometry.PushModelTransform(matrix);
    }

    public override bool PushModelTransform(Vector3d normal)
    {
        return _worldGeometry.PushModelTransform(normal);
    }

    public override bool Ray(Point3d point1, Point3d point2)
    {
        return _worldGeometry.Ray(point1, point2);
    }

    public override bool Shell(Point3dCollection points, IntegerCollection faces,
        EdgeData edgeData, FaceData faceData, VertexData vertexData, bool bAutoGenerateNormals)
    {
        return _worldGeometry.Shell(points, faces, edgeData, faceData, vertexData, bAutoGenerateNormals);
    }

    public override bool Text(Point3d position, Vector3d normal, Vector3d direction,
        string message, bool raw, TextStyle textStyle)
    {
        return _worldGeometry.Text(position, normal, direction, message, raw, textStyle);
    }

    public override bool Text(Point3d position, Vector3d normal, Vector3d direction,
        double height, double width, double oblique, string message)
    {
        return _worldGeometry.Text(position, normal, direction, height, width, oblique, message);
    }

    public override bool WorldLine(Point3d startPoint, Point3d endPoint)
    {
        return _worldGeometry.WorldLine(startPoint, endPoint);
    }

    public override bool Xline(Point3d point1, Point3d point2)
    {
        return _worldGeometry.Xline(point1, point2);
    }

    // ── Geometry overrides : transform push variants ──────────────────────────

    public override Matrix3d PushPositionTransform(PositionBehavior behavior, Point2d offset)
    {
        return default;
    }

    public override Matrix3d PushPositionTransform(PositionBehavior behavior, Point3d offset)
    {
        return default;
    }

    public override Matrix3d PushScaleTransform(ScaleBehavior behavior, Point2d scale)
    {
        return default;
    }

    public override Matrix3d PushScaleTransform(ScaleBehavior behavior, Point3d scale)
    {
        return default;
    }

    public override Matrix3d PushOrientationTransform(OrientationBehavior behavior)
    {
        return default;
    }

    // ── GeometryEx overrides ──────────────────────────────────────────────────

    public override bool Image(ImageBGRA32 imageSource, Point3d position, Vector3d u, Vector3d v)
    {
        return false;
    }

    public override bool Image(ImageBGRA32 imageSource, Point3d position, Vector3d u, Vector3d v,
        TransparencyMode transparencyMode)
    {
        return false;
    }

    public override bool RowOfDots(int count, Point3d start, Vector3d step)
    {
        return false;
    }

    public override bool EllipticalArc(Point3d center, Vector3d normal,
        double majorAxisLength, double minorAxisLength,
        double startDegreeInRads, double endDegreeInRads,
        double tiltDegreeInRads, ArcType arcType)
    {
        return false;
    }

    // ── DeviceContextDraw overrides ──────────────────────────────────────────

    public override bool OwnerDraw(GdiDrawObject gdiDrawObject, Point3d position, Vector3d u, Vector3d v)
    {
        return false;
    }

    public override bool Edge(Curve2dCollection e)
    {
        return false;
    }

    public override bool Curve(Curve3d curve3d)
    {
        return false;
    }

    public override bool DeviceContextPolygon(Point3dCollection points)
    {
        return false;
    }

    public override bool DeviceContextPolyline(Point3dCollection points)
    {
        return false;
    }

    public override bool DeviceContextRasterImage(Point3d origin, Vector3d u, Vector3d v,
        Matrix2d pixel, ObjectId entityId,
        ImageOrg imageOrg, int imageWidth, int imageHeight, short imageColorDepth,
        bool transparency, ImageSource source,
        Vector3d unRotated, ImageOrg originalImage, Matrix2d unRotatedPixel,
        int unRotatedImageWidth, int unRotatedImageHeight)
    {
        return false;
    }

    // ── Eye-coordinate geometry ──────────────────────────────────────────────

    public override bool PolygonEye(Point3dCollection points)
    {
        // The loop writes into the caller's collection, so the caller's points are left in world
        // coordinates after this call returns.
        for (int i = 0; i < points.Count; i++)
            points[i] = points[i].TransformBy(_giViewport.EyeToWorldTransform);

        // The points are now in world coordinates, so the ordinary world-space Polygon is used
        // rather than an eye-space call.
        return _worldGeometry.Polygon(points);
    }

    public override bool PolylineEye(Point3dCollection points)
    {
        // This is the same in-place conversion as in PolygonEye, so the caller's collection is
        // left holding world points here as well.
        for (int i = 0; i < points.Count; i++)
            points[i] = points[i].TransformBy(_giViewport.EyeToWorldTransform);

        // The negated view direction becomes the polyline's normal, and a zero subentity marker is
        // passed because the eye-space call carries none.
        return _worldGeometry.Polyline(points, -(_giViewport.ViewDirection), IntPtr.Zero);
    }
}
