// Stand-in for the CAD system: an attached PDF underlay.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class PdfReference : Entity
    {
    }
}
