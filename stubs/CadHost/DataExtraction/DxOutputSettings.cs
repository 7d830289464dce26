// Stand-in for the CAD system: an extraction's output settings (see IDxOutputSettings).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxOutputSettings : IDxOutputSettings
    {
        public DxOuputFlags OuputFlags { get; set; }

        public string FileName { get; set; } = "";

        public AdoOutput.OutputType FileOutputType { get; set; } = AdoOutput.OutputType.CSV_SYSTEMDEFAULT;

        public ObjectId TableStyleId { get; set; }

        public string TableStyleName { get; set; } = "";

        public string TableTitle { get; set; } = "";

        public string TitleCellStyle { get; set; } = "";

        public string HeaderCellStyle { get; set; } = "";

        public string DataCellStyle { get; set; } = "";

        public bool ManuallySetupTable { get; set; }

        public bool UsePropertyNameAsColumnHeader { get; set; }
    }
}
