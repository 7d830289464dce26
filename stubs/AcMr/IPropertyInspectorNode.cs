// Stand-in for the CAD system's action recorder module: a property changed in the properties palette.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IPropertyInspectorNode : INode
    {
        string Name { get; }

        string Categories { get; }

        string ValueAsString { get; }
    }
}
