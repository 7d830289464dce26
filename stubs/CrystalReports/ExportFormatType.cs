// Stand-in for the report engine's export formats and page orientations (CrystalDecisions.Shared),
// as part 058 names them.
namespace CrystalDecisions.Shared
{
	/// <summary>The formats that ReportDocument.ExportToDisk writes.</summary>
	public enum ExportFormatType
	{
		NoFormat,
		CrystalReport,
		RichText,
		WordForWindows,
		Excel,
		PortableDocFormat,
		ExcelRecord,
		EditableRTF
	}

	public enum PaperOrientation
	{
		DefaultPaperOrientation,
		Portrait,
		Landscape
	}
}
