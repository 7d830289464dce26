// Stand-in for the CAD system: the host's reserved names: the names in the host's own form (a leading
// *), translated to the names that the user sees.
namespace Autodesk.AutoCAD.Runtime
{
    public static class Utilities
    {
        public static string GetReservedString(Autodesk.AutoCAD.DatabaseServices.ReservedStringEnumType type, bool localized)
        {
            return localized ? type.ToString() : "*" + type;
        }

        /// <summary>A reserved name in the user's form ("_TITLE" is Title); other names stay as they are.</summary>
        public static string TranslateReservedString(string name)
        {
            if (string.IsNullOrEmpty(name))
                return name;
            string bare = name.TrimStart('*', '_');
            return bare.Length == name.Length ? name : char.ToUpperInvariant(bare[0]) + bare.Substring(1).ToLowerInvariant();
        }
    }
}
