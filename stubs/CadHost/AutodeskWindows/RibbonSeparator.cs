// Stand-in for the CAD system: a separator between ribbon or menu items (the host's WPF ribbon library).
namespace Autodesk.Windows
{
    public class RibbonSeparator : RibbonItem
    {
    }
}
