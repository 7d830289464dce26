// Stand-in for the CAD system's drawing-indexing runtime: the settings of an indexing job that its
// parameter file gives.
namespace Autodesk.AutoCAD.DwgIndx
{
    public class IndexParams
    {
        /// <summary>"extractorTimeout" in the parameter file, in seconds; null when it gives none.</summary>
        public uint? ExtractorTimeout { get; internal set; }

        /// <summary>"outputFolder" in the parameter file; null when it gives none.</summary>
        internal string OutputFolder { get; set; }
    }
}
