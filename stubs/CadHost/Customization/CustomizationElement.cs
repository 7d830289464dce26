// Stand-in for the CAD system: an item of a customization file, known by its element id.
namespace Autodesk.AutoCAD.Customization
{
    public class CustomizationElement
    {
        public string ElementID { get; set; }
    }
}
