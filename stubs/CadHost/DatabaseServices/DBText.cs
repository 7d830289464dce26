// Stand-in for the CAD system: a single-line text. Drawing file record: TEXT <handle> <text>
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DBText : Entity
    {
        private string text = "";

        /// <summary>The text; line breaks and tabs become spaces, as a single line has them.</summary>
        public string TextString
        {
            get { return text; }
            set { text = (value ?? "").Replace("\r\n", " ").Replace('\n', ' ').Replace('\r', ' ').Replace('\t', ' '); }
        }
    }
}
