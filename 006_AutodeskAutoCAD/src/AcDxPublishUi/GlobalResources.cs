/*
 * Lazily creates one ResourceManager for this class and returns named objects using invariant
 * culture, whatever the UI culture.
 */
using System.Globalization;
using System.Resources;

namespace Autodesk.AutoCAD.AcDxPublishUi;

internal class GlobalResources
{
    private static ResourceManager rm_;
    public static object GetObject(string name)
    {
        if (rm_ is null)
            rm_ = new ResourceManager(typeof(GlobalResources));

        return rm_.GetObject(name, CultureInfo.InvariantCulture);
    }
}
