// Stand-in for the CAD system: a panel of a ribbon tab (the host's WPF ribbon library).
namespace Autodesk.Windows
{
    public class RibbonPanel
    {
        public RibbonPanelSource Source { get; set; }

        public RibbonTab Tab { get; set; }

        public bool IsPinned { get; set; }

        public bool IsCollapsed { get; set; }

        public bool IsEnabled { get; set; } = true;

        public Autodesk.Internal.Windows.RibbonPanelAnimationMode AnimationMode { get; set; }
    }
}
