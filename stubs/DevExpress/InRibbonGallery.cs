// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Collections.Generic;

namespace DevExpress.XtraBars.Ribbon.Gallery
{
    /// <summary>The gallery shown in a ribbon: its groups of items.</summary>
    public class InRibbonGallery
    {
        private readonly List<GalleryItemGroup> groups = new List<GalleryItemGroup>();

        public List<GalleryItemGroup> Groups
        {
            get { return groups; }
        }
    }
}
