// Stand-in for the CAD system: where its ribbon is docked (the host's WPF ribbon library).
namespace Autodesk.Internal.Windows
{
    public enum RibbonDock
    {
        Floating,
        Left,
        Top,
        Right,
        Bottom,
    }
}
