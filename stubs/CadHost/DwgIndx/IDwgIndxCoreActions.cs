// Stand-in for the CAD system's drawing-indexing runtime: the steps of an extraction that a plug-in
// carries out for the extractor worker (ExtractorWorker.RunCoreActions).
namespace Autodesk.AutoCAD.DwgIndx
{
    public interface IDwgIndxCoreActions
    {
        void PrepareForPropertyExtraction();

        void IndexExtractor();

        void Dwf2F2dDwgAuto();

        void ExtractorEnd();

        WorkerParams WorkerParams();
    }
}
