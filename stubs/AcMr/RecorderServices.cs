// Stand-in for the CAD system's action recorder module: its services: the macros, the recorder of each document, and the events that
// tell the user interface of recording and playback.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.MacroRecorder
{
    public class RecorderServices : IRecorderServices
    {
        private static readonly RecorderServices instance = new RecorderServices();
        private readonly Dictionary<Document, DocumentData> documents = new Dictionary<Document, DocumentData>();
        private RecorderFlags flags;

        private RecorderServices()
        {
        }

        public static RecorderServices Instance()
        {
            return instance;
        }

        public event CurrentDocumentChangedEventHandler CurrentDocumentChanged;

        public event NodeModifiedEventHandler NodeModified;

        public event RecorderStateChangedEventHandler RecorderStateChanged;

        public event RecorderFlagsChangedEventHandler RecorderFlagsChanged;

        public MacroManager Macros { get; } = new MacroManager();

        public TaskDialogUtil TaskDialogUtilities { get; } = new TaskDialogUtil();

        public RecorderFlags RecorderFlags
        {
            get { return flags; }
            internal set
            {
                if (flags == value)
                    return;
                flags = value;
                RecorderFlagsChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public IDocumentData GetDocumentData()
        {
            return GetDocumentData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument);
        }

        public IDocumentData GetDocumentData(Document document)
        {
            if (document == null)
                return null;
            if (!documents.TryGetValue(document, out DocumentData data))
                documents[document] = data = new DocumentData(document);
            return data;
        }

        internal void OnRecorderStateChanged(Recorder recorder)
        {
            RecorderStateChanged?.Invoke(recorder, EventArgs.Empty);
        }

        internal void OnNodeModified(object sender, INode node, NodeModifiedEventArgs.EventId id)
        {
            NodeModified?.Invoke(sender, new NodeModifiedEventArgs(node, id));
        }
    }
}
