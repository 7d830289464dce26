// Stand-in for the CAD system: a ribbon tab's reference to a ribbon panel.
namespace Autodesk.AutoCAD.Customization
{
    public class RibbonPanelSourceReference
    {
        public string PanelId { get; set; }
    }
}
