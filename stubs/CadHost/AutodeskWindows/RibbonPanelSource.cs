// Stand-in for the CAD system: the definition of a ribbon panel (the host's WPF ribbon library).
namespace Autodesk.Windows
{
    public class RibbonPanelSource
    {
        public string Id { get; set; }

        public string Title { get; set; }
    }
}
