// Stand-in for the CAD system: an entity's transparency, or where it comes from.
namespace Autodesk.AutoCAD.Colors
{
    public struct Transparency
    {
        public Transparency(TransparencyMethod transparencyMethod)
        {
            TransparencyMethod = transparencyMethod;
            Alpha = 255;
        }

        public Transparency(byte alpha)
        {
            TransparencyMethod = TransparencyMethod.ByAlpha;
            Alpha = alpha;
        }

        public TransparencyMethod TransparencyMethod { get; }

        public byte Alpha { get; }

        public bool IsByAlpha => TransparencyMethod == TransparencyMethod.ByAlpha;

        public bool IsByLayer => TransparencyMethod == TransparencyMethod.ByLayer;

        public bool IsByBlock => TransparencyMethod == TransparencyMethod.ByBlock;
    }
}
