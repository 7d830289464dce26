/*
 * Provides the world-draw side of drawing for one source entity at a time. The constructor shares
 * one DisplayIngredients between the traits and the world geometry, builds the context from the
 * source database and those traits, and fixes a curve tolerance from the viewport cache's view
 * size. The cached visual style chooses the regen type. SourceEntity must be assigned before
 * NumberOfIsolines is read.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.ExportLayout;

// --- GiWorldDraw ---
// The world-level WorldDraw implementation.

internal sealed class GiWorldDraw : WorldDraw
{
    private GiContext           _context;
    private GiWorldGeometry     _worldGeom;
    private GiDrawableTraits    _subEntTraits;
    /// <summary>
    /// Passed by ref to both the traits constructor and the world geometry constructor, and exposed
    /// through Ingredients.
    /// </summary>
    private DisplayIngredients  _ingredients;
    private Database            _sourceDatabase;
    private ViewportDataCache   _viewportCache;
    private Entity              _currentEntity;
    /// <summary>
    /// Tolerance returned by Deviation for the curve and facet request types, computed once in the
    /// constructor.
    /// </summary>
    private double              _deviation;

    public GiWorldDraw(Database srcDb, ViewportDataCache vpCache)
    {
        _ingredients  = new DisplayIngredients();
        // The order matters: the traits must exist before the context that takes them, and the
        // context before the world geometry that takes it along with this draw object.
        _subEntTraits = new GiDrawableTraits(ref _ingredients);
        _context      = new GiContext(srcDb, _subEntTraits);
        _worldGeom    = new GiWorldGeometry(this, _context, ref _ingredients);
        _sourceDatabase = srcDb;
        _viewportCache  = vpCache;
        // For example, a ViewHeight of 100 and a Height of 800 give 100 / 800 * 0.03125 =
        // 0.00390625. Because this is double division, a Height of 0 gives infinity or NaN.
        _deviation      = _viewportCache.ViewHeight / _viewportCache.Height * 0.03125;
    }

    // ── Required overrides ───────────────────────────────────────────────────

    public override Context Context => _context;

    public override bool IsDragging => false;

    /// <summary>
    /// Reads the database through SourceEntity, so reading this before an entity is assigned throws
    /// NullReferenceException.
    /// </summary>
    public override int NumberOfIsolines => _currentEntity.Database.Isolines;

    public override Autodesk.AutoCAD.GraphicsInterface.Geometry RawGeometry => _worldGeom;

    public override bool RegenAbort => false;

    public override RegenType RegenType
    {
        get
        {
            var vsType = _viewportCache.VisualStyleType;
            // Only the two wireframe styles map to standard display; every other visual style type
            // gets shaded display.
            return vsType == VisualStyleType.Wireframe2D || vsType == VisualStyleType.Wireframe3D
                ? RegenType.StandardDisplay : RegenType.ShadedDisplay;
        }
    }

    public override SubEntityTraits SubEntityTraits => _subEntTraits;

    public override double Deviation(DeviationType devType, Point3d pointOnCurve)
    {
        // The five listed types get the view-scaled tolerance, and any other deviation type gets a
        // fixed 1.0.
        return devType is DeviationType.MaxDevForCircle or DeviationType.MaxDevForCurve
            or DeviationType.MaxDevForBoundary or DeviationType.MaxDevForIsoline
            or DeviationType.MaxDevForFacet
            ? _deviation : 1.0;
    }

    public override WorldGeometry Geometry => _worldGeom;

    // ── Extended members ─────────────────────────────────────────────────────

    public Entity SourceEntity
    {
        get => _currentEntity;
        set => _currentEntity = value;
    }

    public ViewportDataCache ViewportCache => _viewportCache;

    public GiWorldGeometry GiWorldGeometry => _worldGeom;

    public GiDrawableTraits GiDrawableTraits => _subEntTraits;

    public DisplayIngredients Ingredients => _ingredients;
}
