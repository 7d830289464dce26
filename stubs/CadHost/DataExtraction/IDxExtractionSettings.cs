// Stand-in for the CAD system: a data extraction's settings as the wizard sees them: the extractor,
// the wizard's choices, the refined report, the output and the template file they are kept in.
namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxExtractionSettings
    {
        IDxDrawingDataExtractor DrawingDataExtractor { get; }

        WizardSettings WizardSettings { get; }

        IDxReport Report { get; set; }

        IDxOutputSettings OutputSettings { get; set; }

        string Filename { get; }
    }
}
