// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Collections.Generic;
using System.Drawing;

namespace DevExpress.XtraBars.Ribbon.Gallery
{
    /// <summary>The drop-down form of a ribbon gallery.</summary>
    public class InDropDownGallery
    {
        private readonly List<GalleryItemGroup> groups = new List<GalleryItemGroup>();

        public List<GalleryItemGroup> Groups
        {
            get { return groups; }
        }

        public bool AllowFilter { get; set; }

        public bool AllowHoverImages { get; set; }

        public bool ShowGroupCaption { get; set; }

        public bool ShowItemText { get; set; }

        public int ColumnCount { get; set; }

        public Size ImageSize { get; set; }

        /// <summary>Copies the groups and items of the ribbon gallery.</summary>
        public void CreateFrom(InRibbonGallery gallery)
        {
            groups.Clear();
            foreach (GalleryItemGroup source in gallery.Groups)
            {
                GalleryItemGroup group = new GalleryItemGroup();
                group.Caption = source.Caption;
                foreach (GalleryItem item in source.Items)
                {
                    group.Items.Add(new GalleryItem { Caption = item.Caption, Hint = item.Hint, Image = item.Image, HoverImage = item.HoverImage });
                }
                groups.Add(group);
            }
        }
    }
}
