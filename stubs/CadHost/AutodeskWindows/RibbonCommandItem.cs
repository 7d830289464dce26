// Stand-in for the CAD system: a ribbon item that the user acts on (the host's WPF ribbon library).
namespace Autodesk.Windows
{
    public class RibbonCommandItem : RibbonItem
    {
    }
}
