using System;
#if NETSCRIPTING
using Batch = Galtarix.Capture.CaptureModule.InteropServices.IBatch;
using Document = Galtarix.Capture.CaptureModule.InteropServices.IDocument;
using Folder = Galtarix.Capture.CaptureModule.InteropServices.IFolder;

namespace Galtarix.AscentCapture.NetScripting
#else
using Batch = Galtarix.AscentCaptureModule.Batch;
using Document = Galtarix.AscentCaptureModule.Document;
using Folder = Galtarix.AscentCaptureModule.Folder;

namespace Galtarix.AscentCapture.Scripting
#endif
{
    /// <summary>
    /// Base of a document validation script. The script host raises its events through the private
    /// Raise methods; a handler sets SaveAndSkip, or throws ValidationErrorException,
    /// RejectAndSkipDocumentException or FatalErrorException.
    /// </summary>
    public class DocumentValidationScript : ScriptBase
    {
        public DocumentValidationScript()
        {
        }

        public DocumentValidationScript(bool bIsValidation, string strUserID, string strLocaleName)
            : base(bIsValidation, strUserID, strLocaleName)
        {
        }

        public event EventHandler<BatchEventArgs> BatchLoading;
        public event EventHandler<BatchEventArgs> BatchUnloading;
        public event EventHandler<PreDocumentEventArgs> DocumentPreProcessing;
        public event EventHandler<PostDocumentEventArgs> DocumentPostProcessing;

        private void RaiseBatchLoadingEvent(Batch oBatch)
        {
            BatchLoading?.Invoke(this, new BatchEventArgs(oBatch));
        }

        private void RaiseBatchUnloadingEvent(Batch oBatch)
        {
            BatchUnloading?.Invoke(this, new BatchEventArgs(oBatch));
        }

        private PreDocumentEventArgs RaiseDocumentPreProcessingEvent(Document oDocument, bool bAlreadyProcessed)
        {
            var oArgs = new PreDocumentEventArgs(oDocument, bAlreadyProcessed);
            DocumentPreProcessing?.Invoke(this, oArgs);
            return oArgs;
        }

        private void RaiseDocumentPostProcessingEvent(Document oDocument, bool bDataAccepted)
        {
            DocumentPostProcessing?.Invoke(this, new PostDocumentEventArgs(oDocument, bDataAccepted));
        }
    }

    /// <summary>
    /// Base of a folder validation script, raised as the document one is.
    /// </summary>
    public class FolderValidationScript : ScriptBase
    {
        public FolderValidationScript()
        {
        }

        public FolderValidationScript(bool bIsValidation, string strUserID, string strLocaleName)
            : base(bIsValidation, strUserID, strLocaleName)
        {
        }

        public event EventHandler<BatchEventArgs> BatchLoading;
        public event EventHandler<BatchEventArgs> BatchUnloading;
        public event EventHandler<PreFolderEventArgs> FolderPreProcessing;
        public event EventHandler<PostFolderEventArgs> FolderPostProcessing;

        private void RaiseBatchLoadingEvent(Batch oBatch)
        {
            BatchLoading?.Invoke(this, new BatchEventArgs(oBatch));
        }

        private void RaiseBatchUnloadingEvent(Batch oBatch)
        {
            BatchUnloading?.Invoke(this, new BatchEventArgs(oBatch));
        }

        private PreFolderEventArgs RaiseFolderPreProcessingEvent(Folder oFolder, bool bAlreadyProcessed)
        {
            var oArgs = new PreFolderEventArgs(oFolder, bAlreadyProcessed);
            FolderPreProcessing?.Invoke(this, oArgs);
            return oArgs;
        }

        private void RaiseFolderPostProcessingEvent(Folder oFolder, bool bDataAccepted)
        {
            FolderPostProcessing?.Invoke(this, new PostFolderEventArgs(oFolder, bDataAccepted));
        }
    }

    /// <summary>
    /// Base of a recognition script (the recognition module's value and confidence of a zone).
    /// </summary>
    public class RecognitionScript
    {
        public event EventHandler<RecognitionLoadingEventArgs> BatchLoading;
        public event EventHandler BatchUnloading;
        public event EventHandler<PreRecognitionEventArgs> RecognitionPreProcessing;
        public event EventHandler<PostRecognitionEventArgs> RecognitionPostProcessing;

        private bool RaiseBatchLoadingEvent(bool bImageFileRequired)
        {
            var oArgs = new RecognitionLoadingEventArgs { ImageFileRequired = bImageFileRequired };
            BatchLoading?.Invoke(this, oArgs);
            return oArgs.ImageFileRequired;
        }

        private void RaiseBatchUnloadingEvent()
        {
            BatchUnloading?.Invoke(this, EventArgs.Empty);
        }

        private PreRecognitionEventArgs RaiseRecognitionPreProcessingEvent(int nConfidence, string strImageFile,
            int nRegistrationHorizBMU, int nRegistrationVertBMU, bool bSaveAndSkip, string strSearchText, string strValue)
        {
            var oArgs = new PreRecognitionEventArgs
            {
                Confidence = nConfidence, ImageFile = strImageFile, RegistrationHorizBMU = nRegistrationHorizBMU,
                RegistrationVertBMU = nRegistrationVertBMU, SaveAndSkip = bSaveAndSkip, SearchText = strSearchText, Value = strValue
            };
            RecognitionPreProcessing?.Invoke(this, oArgs);
            return oArgs;
        }

        private PostRecognitionEventArgs RaiseRecognitionPostProcessinggEvent(int nConfidence, string strImageFile,
            int nRegistrationHorizBMU, int nRegistrationVertBMU, string strSearchText, string strValue)
        {
            var oArgs = new PostRecognitionEventArgs
            {
                Confidence = nConfidence, ImageFile = strImageFile, RegistrationHorizBMU = nRegistrationHorizBMU,
                RegistrationVertBMU = nRegistrationVertBMU, SearchText = strSearchText, Value = strValue
            };
            RecognitionPostProcessing?.Invoke(this, oArgs);
            return oArgs;
        }
    }
}
