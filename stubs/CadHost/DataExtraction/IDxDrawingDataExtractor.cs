// Stand-in for the CAD system: the part of an extraction that scans drawings for their types of
// objects and the properties of each.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxDrawingDataExtractor
    {
        DxExtractorSettings Settings { get; }

        /// <summary>Scans the drawings of the settings' drawing list (relative ones taken from rootPath); false when one can't be read.</summary>
        bool DiscoverTypesAndProperties(string rootPath);

        List<IDxTypeDescriptor> DiscoveredTypesAndProperties { get; }

        /// <summary>Reads the selected columns of the objects of the selected types from each drawing into ExtractedData;
        /// false when the progress handler cancels.</summary>
        bool ExtractData(string rootPath);

        System.Data.DataTable ExtractedData { get; }

        event DxProgressHandler OnProgress;

        event DxErrorHandler OnError;
    }
}
