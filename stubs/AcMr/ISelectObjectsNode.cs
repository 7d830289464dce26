// Stand-in for the CAD system's action recorder module: a selection of objects.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface ISelectObjectsNode : INode
    {
        bool UsePlaybackPickfirst { get; set; }

        bool UseInferredSelection { get; set; }

        bool CanUsePlaybackPickfirst { get; }

        bool CanUseInferredSelection { get; }

        bool Paused { get; set; }
    }
}
