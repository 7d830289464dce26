// Stand-in for the CAD system: an inserted raster image, known by its image name.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class RasterImage : Entity
    {
        public string Name { get; set; }
    }
}
