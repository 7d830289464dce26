// Stand-in for the CAD system: the tooltip of a ribbon item (the host's WPF ribbon library).
namespace Autodesk.Windows
{
    public class RibbonToolTip
    {
        public string Title { get; set; }

        public object Content { get; set; }

        public bool IsHelpEnabled { get; set; } = true;
    }
}
