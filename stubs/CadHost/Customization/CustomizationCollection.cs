// Stand-in for the CAD system: a list of customization elements.
namespace Autodesk.AutoCAD.Customization
{
    public class CustomizationCollection : System.Collections.Generic.List<CustomizationElement>
    {
    }
}
