// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Drawing;

namespace DevExpress.XtraBars.Ribbon
{
    /// <summary>One picture of a gallery.</summary>
    public class GalleryItem
    {
        public string Caption { get; set; }

        public string Hint { get; set; }

        public Image Image { get; set; }

        public Image HoverImage { get; set; }
    }
}
