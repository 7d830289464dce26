// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.XtraBars.Ribbon
{
    /// <summary>A captioned group of gallery items.</summary>
    public class GalleryItemGroup
    {
        private readonly GalleryItemCollection items = new GalleryItemCollection();

        public string Caption { get; set; }

        public GalleryItemCollection Items
        {
            get { return items; }
        }
    }
}
