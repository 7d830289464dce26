namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    /// <summary>
    /// Has no members yet and exposes nothing.
    /// </summary>
    public sealed class AnnotationContextHelper
    {
    }
}
