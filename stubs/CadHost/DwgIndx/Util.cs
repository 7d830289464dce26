// Stand-in for the CAD system's drawing-indexing runtime: the moniker of a property, "set/name/type".
namespace Autodesk.AutoCAD.DwgIndx
{
    public static class Util
    {
        public static string BuildMonikerString(string propertySetId, string propertyName, string dataType)
        {
            return propertySetId + "/" + propertyName + "/" + dataType;
        }
    }
}
