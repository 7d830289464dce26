/*
 * Lazily creates one ResourceManager for this class and returns named strings for the current UI
 * culture.
 */
using System.Resources;

namespace Autodesk.AutoCAD.AcDxPublishUi;

internal class LocalResources
{
    private static ResourceManager rm_;

    public static string GetString(string name)
    {
        if (rm_ is null)
            rm_ = new ResourceManager(typeof(LocalResources));

        return rm_.GetString(name);
    }
}
