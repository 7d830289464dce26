// Stand-in for the CAD system's drawing-indexing runtime: how a property's text is to be taken
// (a literal, or text that is translated; the stand-in has no translated texts).
namespace Autodesk.AutoCAD.DwgIndx
{
    public class IndexPropertyProperties
    {
        private bool literal;

        public void SetLiteral(bool value) => literal = value;

        public bool IsLiteral() => literal;

        public bool IsLocalized() => false;
    }
}
