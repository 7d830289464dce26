// Stand-in for the CAD system: a material.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Material : DBObject
    {
        public string Name { get; set; }
    }
}
