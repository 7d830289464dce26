// Stand-in for the CAD system: a column of an extraction's table.
namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxColumn
    {
        PropertyFlags Flags { get; set; }
    }
}
