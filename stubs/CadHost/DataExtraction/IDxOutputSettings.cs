// Stand-in for the CAD system: the output of an extraction: a table in the drawing (its style, title
// and cell styles) and a file.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxOutputSettings
    {
        DxOuputFlags OuputFlags { get; set; }

        string FileName { get; set; }

        AdoOutput.OutputType FileOutputType { get; set; }

        ObjectId TableStyleId { get; set; }

        string TableStyleName { get; set; }

        string TableTitle { get; set; }

        string TitleCellStyle { get; set; }

        string HeaderCellStyle { get; set; }

        string DataCellStyle { get; set; }

        bool ManuallySetupTable { get; set; }

        bool UsePropertyNameAsColumnHeader { get; set; }
    }
}
