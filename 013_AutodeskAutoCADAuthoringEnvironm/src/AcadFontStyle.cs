/*
 * Four font style combinations, numbered zero to three, with Regular last.
 */
namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    internal enum AcadFontStyle
    {
        Bold = 0,
        BoldItalic = 1,
        Italic = 2,
        Regular = 3
    }
}
