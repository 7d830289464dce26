// Stand-in for the CAD system: how a ribbon panel is drawn to the user's attention (the host's WPF
// ribbon library).
namespace Autodesk.Internal.Windows
{
    public enum RibbonPanelAnimationMode
    {
        None,
        Reveal,
    }
}
