// Stand-in for the CAD system's action recorder module: a point given at a prompt.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IGetPointNode : INode
    {
        Autodesk.AutoCAD.Geometry.Point3d Value { get; }

        bool Relative { get; set; }

        bool CanBeRelative { get; }
    }
}
