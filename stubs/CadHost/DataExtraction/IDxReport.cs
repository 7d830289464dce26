// Stand-in for the CAD system: the refined table of an extraction, as a template keeps it.
namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxReport
    {
    }
}
