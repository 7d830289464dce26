// Stand-in for the CAD system: a ribbon drop-down list (the host's WPF ribbon library); what it lists
// is bound by the ribbon's definition.
namespace Autodesk.Windows
{
    public class RibbonCombo : RibbonItem
    {
    }
}
