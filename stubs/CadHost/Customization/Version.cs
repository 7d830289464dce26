// Stand-in for the CAD system: the customization file versions.
namespace Autodesk.AutoCAD.Customization
{
    public enum Version
    {
        Watt2026
    }
}
