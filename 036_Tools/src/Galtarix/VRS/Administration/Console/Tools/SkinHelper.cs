/*
 * Builds the ribbon skin-picker gallery and remembers the chosen skin between runs.
 * GetLastUsedThemeName reads the stored name through AdminConfigUtility; when none is stored, it
 * takes the skin manager's valid name for "Blue" and writes that back. GetGalleryItems switches
 * one UserLookAndFeel through every registered skin and paints two preview bitmaps for each,
 * caching them as .bmp files under the user's application-data folder. InitDropDownGallery copies
 * a ribbon gallery into a drop-down and shows the larger previews as the item images.
 */
using System;
using System.IO;

using System.Drawing;
using DevExpress.Skins;
using DevExpress.Utils.Drawing;
using DevExpress.LookAndFeel;

namespace Galtarix.VRS.Administration.Console.Tools
{
    /// <summary>
    /// GetInstance hands out one shared instance, created on the first call. The instance holds no
    /// state of its own, so every call reads or writes the config file afresh.
    /// </summary>
    public class SkinHelper
    {
        static SkinHelper _instance = null;

        public static SkinHelper GetInstance()
        {
            if (_instance == null)
                _instance = new SkinHelper();
            return _instance;
        }

        private string GetLastUsedThemeNameFromFile()
        {
            using (AdminConfigUtility config = new AdminConfigUtility())
            {
                AdminConfig settings = config.Load();
                return settings.LastUsedTheme == null ? null : settings.LastUsedTheme;
            }
        }

        /// <summary>
        /// Loads the full config before changing only LastUsedTheme, so the other saved settings
        /// survive the write.
        /// </summary>
        public void SaveLastUsedThemeName(string lastUsedThemeName)
        {
            using (AdminConfigUtility config = new AdminConfigUtility())
            {
                AdminConfig settings = config.Load();
                settings.LastUsedTheme = lastUsedThemeName;
                config.Save(settings);
            }

            return;
        }

        public string GetLastUsedThemeName()
        {
            string result = GetLastUsedThemeNameFromFile();
            // Only null triggers the fallback; an empty stored name is returned unchanged.
            if (result == null)
            {
                result = SkinManager.Default.GetValidSkinName("Blue");
                SaveLastUsedThemeName(result);
            }
            return result;
        }

        public DevExpress.XtraBars.Ribbon.GalleryItemCollection GetGalleryItems()
        {
            DevExpress.XtraBars.Ribbon.GalleryItemCollection result = new DevExpress.XtraBars.Ribbon.GalleryItemCollection();

            DevExpress.LookAndFeel.UserLookAndFeel ulf = new UserLookAndFeel(null);
            System.Drawing.Bitmap temp = null, hp = null;
            // Cache directory for the preview bitmaps. Files found here are reused on later runs
            // without any size check, so deleting a file forces that image to be redrawn.
            string outFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"Galtarix\VRSAdministrationConsole\SkinGallery");
            if (!Directory.Exists(outFile))
                Directory.CreateDirectory(outFile);
            string outPath = string.Empty;
            foreach (SkinContainer sc in SkinManager.Default.Skins)
            {
                // The skin must be set before GetSkinImage runs, because the painters draw in
                // whatever style ulf has at that moment.
                ulf.SetSkinStyle(sc.SkinName);
                DevExpress.XtraBars.Ribbon.GalleryItem item = new DevExpress.XtraBars.Ribbon.GalleryItem();
                item.Caption = sc.SkinName;
                outPath = Path.Combine(outFile, sc.SkinName + ".bmp");
                if (File.Exists(outPath))
                {
                    temp = new System.Drawing.Bitmap(outPath);
                }
                else
                {
                    // The normal image is 32x17 with a 2-pixel inset; the hover image below is
                    // 70x36 with a 5-pixel inset.
                    temp = GetSkinImage(ulf, 32, 17, 2);
                    temp.Save(outPath);
                }
                item.Image = temp;

                outPath = Path.Combine(outFile, sc.SkinName + "_hover.bmp");
                if (File.Exists(outPath))
                {
                    hp = new System.Drawing.Bitmap(outPath);
                }
                else
                {
                    hp = GetSkinImage(ulf, 70, 36, 5);
                    hp.Save(outPath);
                }
                item.HoverImage = hp;
                item.Caption = sc.SkinName;
                item.Hint = sc.SkinName;
                result.Add(item);
            }
            return result;
        }
        /// <summary>
        /// Paints a group-panel background and a border over the whole bitmap, then a button inset
        /// by indent on every side. For 70x36 with indent 5, the button sits at (5,5) and is 60x26.
        /// </summary>
        private Bitmap GetSkinImage(UserLookAndFeel ulf, int width, int height, int indent)
        {
            Bitmap result = new Bitmap(width, height);

            using (Graphics g = Graphics.FromImage(result))
            {
                StyleObjectInfoArgs info = new StyleObjectInfoArgs(new GraphicsCache(g));
                info.Bounds = new Rectangle(0, 0, width, height);
                ulf.Painter.GroupPanel.DrawObject(info);

                ulf.Painter.Border.DrawObject(info);
                info.Bounds = new Rectangle(indent, indent, width - indent * 2, height - indent * 2);
                ulf.Painter.Button.DrawObject(info);
            }
            return result;
        }
        public void InitDropDownGallery(DevExpress.XtraBars.Ribbon.Gallery.InRibbonGallery ribbonGallery, DevExpress.XtraBars.Ribbon.Gallery.InDropDownGallery popupGallery)
        {
            popupGallery.CreateFrom(ribbonGallery);
            popupGallery.AllowFilter = false;
            popupGallery.ShowItemText = true;
            popupGallery.ShowGroupCaption = true;
            // Hover images are turned off and each item's Image is replaced by its HoverImage, so
            // the drop-down shows the 70x36 previews at the ImageSize set below. An item with no
            // HoverImage ends up with a null Image.
            popupGallery.AllowHoverImages = false;

            foreach (DevExpress.XtraBars.Ribbon.GalleryItemGroup group in popupGallery.Groups)
            {
                foreach (DevExpress.XtraBars.Ribbon.GalleryItem item in group.Items)
                {
                    item.Image = item.HoverImage;
                }
            }
            popupGallery.ColumnCount = 2;
            popupGallery.ImageSize = new Size(70, 36);
        }
    }
}
