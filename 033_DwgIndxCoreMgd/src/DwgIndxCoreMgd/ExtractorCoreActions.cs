/*
 * Adapts the IDwgIndxCoreActions steps to one document and one WorkerParams, forwarding each step
 * to IndexExtractorCommand or Utils with the parameter file path, plus the main input path for
 * property extraction. The class holds no other state and imposes no order on the steps.
 */
using Autodesk.AutoCAD.DwgIndx;

namespace DwgIndxCoreMgd
{
    internal class ExtractorCoreActions : IDwgIndxCoreActions
    {
        private Autodesk.AutoCAD.ApplicationServices.Document m_document = null;
        private WorkerParams m_params = null;

        public ExtractorCoreActions(Autodesk.AutoCAD.ApplicationServices.Document doc, WorkerParams wp)
        {
            this.m_document = doc;
            this.m_params = wp;
        }

        public void IndexExtractor()
        {
            IndexExtractorCommand.IndexExtractorGuts(m_document, m_params.ParamFilePath);
        }

        public void Dwf2F2dDwgAuto()
        {
            IndexExtractorCommand.Dwf2F2dAutoCommandNoPrompt(m_document, m_params.ParamFilePath);
        }

        public void PrepareForPropertyExtraction()
        {
            Utils.PrepareForPropertyExtraction(m_params.ParamFilePath, m_params.MainInputFilePath);
        }

        public void ExtractorEnd()
        {
            IndexExtractorCommand.ExtractorEndGuts(m_document, m_params.ParamFilePath);
        }

        /// <summary>
        /// Returns the same instance that was given to the constructor.
        /// </summary>
        public WorkerParams WorkerParams()
        {
            return this.m_params;
        }
    }

}
