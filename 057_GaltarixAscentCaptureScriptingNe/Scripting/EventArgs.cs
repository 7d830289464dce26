using System;
#if NETSCRIPTING
using Batch = Galtarix.Capture.CaptureModule.InteropServices.IBatch;
using BatchField = Galtarix.Capture.CaptureModule.InteropServices.IBatchField;
using Document = Galtarix.Capture.CaptureModule.InteropServices.IDocument;
using Folder = Galtarix.Capture.CaptureModule.InteropServices.IFolder;
using IndexField = Galtarix.Capture.CaptureModule.InteropServices.IIndexField;

namespace Galtarix.AscentCapture.NetScripting
#else
using Batch = Galtarix.AscentCaptureModule.Batch;
using BatchField = Galtarix.AscentCaptureModule.BatchField;
using Document = Galtarix.AscentCaptureModule.Document;
using Folder = Galtarix.AscentCaptureModule.Folder;
using IndexField = Galtarix.AscentCaptureModule.IndexField;

namespace Galtarix.AscentCapture.Scripting
#endif
{
    public class BatchEventArgs : EventArgs
    {
        public BatchEventArgs(Batch oBatch)
        {
            Batch = oBatch;
        }

        public Batch Batch { get; }
    }

    public class PreDocumentEventArgs : EventArgs
    {
        public PreDocumentEventArgs(Document oDocument, bool bAlreadyProcessed)
        {
            Document = oDocument;
            AlreadyProcessed = bAlreadyProcessed;
        }

        public Document Document { get; }
        public bool AlreadyProcessed { get; }
        /// <summary>Set by the script: save the document and skip its validation.</summary>
        public bool SaveAndSkip { get; set; }
    }

    public class PostDocumentEventArgs : EventArgs
    {
        public PostDocumentEventArgs(Document oDocument, bool bDataAccepted)
        {
            Document = oDocument;
            DataAccepted = bDataAccepted;
        }

        public Document Document { get; }
        public bool DataAccepted { get; }
    }

    public class PreFolderEventArgs : EventArgs
    {
        public PreFolderEventArgs(Folder oFolder, bool bAlreadyProcessed)
        {
            Folder = oFolder;
            AlreadyProcessed = bAlreadyProcessed;
        }

        public Folder Folder { get; }
        public bool AlreadyProcessed { get; }
        /// <summary>Set by the script: save the folder and skip its validation.</summary>
        public bool SaveAndSkip { get; set; }
    }

    public class PostFolderEventArgs : EventArgs
    {
        public PostFolderEventArgs(Folder oFolder, bool bDataAccepted)
        {
            Folder = oFolder;
            DataAccepted = bDataAccepted;
        }

        public Folder Folder { get; }
        public bool DataAccepted { get; }
    }

    /// <summary>
    /// The field of a field event: an index field, or a batch field.
    /// </summary>
    public class FieldEventArgs : EventArgs
    {
        internal FieldEventArgs(object oField)
        {
            IndexField = oField as IndexField;
            BatchField = IndexField == null ? oField as BatchField : null;
        }

        public IndexField IndexField { get; }
        public BatchField BatchField { get; }
    }

    public class FormatFieldEventArgs : FieldEventArgs
    {
        public FormatFieldEventArgs(IndexField oIndexField, string strDisplayValue) : base(oIndexField)
        {
            DisplayValue = strDisplayValue;
        }

        public FormatFieldEventArgs(BatchField oBatchField, string strDisplayValue) : base(oBatchField)
        {
            DisplayValue = strDisplayValue;
        }

        /// <summary>The value as entered; the script may rewrite it.</summary>
        public string DisplayValue { get; set; }
    }

    public delegate void FormatFieldEventHandler(object sender, FormatFieldEventArgs e);

    public class PreFieldEventArgs : FieldEventArgs
    {
        public enum SkipModeEnum
        {
            NoSkip,
            SaveAndSkipField,
            SaveAndSkipAll
        }

        internal PreFieldEventArgs(object oField) : base(oField)
        {
        }

        /// <summary>Set by the script: skip this field, or save and skip the document or folder.</summary>
        public SkipModeEnum SkipMode { get; set; }
    }

    public delegate void PreFieldEventHandler(object sender, PreFieldEventArgs e);

    public class PostFieldEventArgs : FieldEventArgs
    {
        internal PostFieldEventArgs(object oField, string strEnteredValue) : base(oField)
        {
            EnteredValue = strEnteredValue;
        }

        public string EnteredValue { get; }
    }

    public delegate void PostFieldEventHandler(object sender, PostFieldEventArgs e);

    public class RecognitionLoadingEventArgs : EventArgs
    {
        /// <summary>Whether the recognition needs the zone's image file; the script may change it.</summary>
        public bool ImageFileRequired { get; set; }
    }

    /// <summary>
    /// A recognized zone: the script may change its confidence, registration and value.
    /// </summary>
    public class PostRecognitionEventArgs : EventArgs
    {
        public int Confidence { get; set; }
        public string ImageFile { get; set; }
        public int RegistrationHorizBMU { get; set; }
        public int RegistrationVertBMU { get; set; }
        public string SearchText { get; set; }
        public string Value { get; set; }
    }

    /// <summary>
    /// A zone about to be recognized; SaveAndSkip keeps the value given and skips the recognition.
    /// </summary>
    public class PreRecognitionEventArgs : PostRecognitionEventArgs
    {
        public bool SaveAndSkip { get; set; }
    }
}
