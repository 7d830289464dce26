// Stand-in for the CAD system: the kind of support file that the host's FindFile looks for.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum FindFileHint
    {
        Default,
        FontFile,
        CompiledShapeFile,
        TrueTypeFontFile,
        EmbeddedImageFile,
        XRefDrawing,
        PatternFile,
        ArxApplication,
        FontMapFile,
    }
}
