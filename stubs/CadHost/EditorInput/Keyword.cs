// Stand-in for the CAD system: one keyword of a prompt: the name that the code sees (global), the
// one that the user types (local) and the one shown.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class Keyword
    {
        internal Keyword(string globalName, string localName, string displayName)
        {
            GlobalName = globalName;
            LocalName = string.IsNullOrEmpty(localName) ? globalName : localName;
            DisplayName = string.IsNullOrEmpty(displayName) ? LocalName : displayName;
        }

        public string GlobalName { get; }

        public string LocalName { get; }

        public string DisplayName { get; }

        public bool Visible { get; set; } = true;

        public bool Enabled { get; set; } = true;
    }
}
