// Stand-in for the CAD system: an entity's transparency (by layer, or an alpha of 0 to 255).
namespace Autodesk.AutoCAD.Colors
{
    public struct Transparency
    {
        private readonly bool byAlpha;

        public Transparency(byte alpha)
        {
            Alpha = alpha;
            byAlpha = true;
        }

        public byte Alpha { get; }

        public bool IsByAlpha => byAlpha;

        public bool IsByLayer => !byAlpha;
    }
}
