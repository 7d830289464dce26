// Stand-in for the CAD system: an item of a pull-down menu in a customization file.
namespace Autodesk.AutoCAD.Customization
{
    public class PopMenuItem : CustomizationElement
    {
        public string Name { get; set; }
    }
}
