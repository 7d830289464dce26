// Stand-in for the CAD system: a workspace's reference to a ribbon panel.
namespace Autodesk.AutoCAD.Customization
{
    public class WSRibbonPanelSourceReference
    {
        public string PanelId { get; set; }
    }
}
