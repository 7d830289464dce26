/*
 * Holds the colours, fonts, gradient direction and two theme strings used to paint the console's
 * panels. Each value sits in a private field with a hard-coded default and is exposed through a
 * get/set property that does no validation and raises no change notification. GetColor works
 * separately: it maps each DevExColors value to a constant and never reads or writes the fields,
 * so changing a property does not change what it returns. Nothing here applies the values; callers
 * read them and paint with them. Every new instance starts from the same defaults and builds its
 * own set of ten Font objects.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;

namespace Galtarix.VRS.Administration.Console.Tools
{
    /// <summary>
    /// Properties can be set in any order, and every setter accepts any value, including a null
    /// Font or Color.Empty. Each getter returns exactly what was last stored.
    /// </summary>
    public class ThemeSettings
    {
        /// <summary>
        /// Name and ThemeCaption both start as "Blue" but are stored separately, so setting one
        /// leaves the other unchanged.
        /// </summary>
        private string m_ThemeName = "Blue";
        private string m_ThemeCaption = "Blue";

        /// <summary>
        /// With four arguments, FromArgb takes alpha first, so (255, 0, 0, 0) is opaque black.
        /// Three-argument calls such as FromArgb(248, 176, 80) are also fully opaque, because alpha
        /// is then 255.
        /// </summary>
        private Color m_StatusBarForeColor = Color.FromArgb(255, 0, 0, 0);

        private Color m_BatchesListCaptionForeColor = Color.FromArgb(255, 50, 50, 50);
        /// <summary>
        /// Font sizes are in points, the unit Font uses when none is given. Each field initializer
        /// creates a new Font, so two instances never share font objects unless a caller assigns
        /// one to both.
        /// </summary>
        private Font m_BatchesListCaptionFont = new Font("Tahoma", 8.25F, FontStyle.Bold);

        /// <summary>
        /// Captions use bold Tahoma, while list items and performance text use regular Lucida
        /// Console, a fixed-width face in which every character has the same advance.
        /// </summary>
        private Color m_BatchesListItems = Color.FromArgb(255, 49, 106, 197);
        private Font m_BatchesListItemsFont = new Font("Lucida Console", 8.25F , FontStyle.Regular);

        /// <summary>
        /// The performance defaults repeat the batches-list pair exactly: caption (50,50,50) in
        /// bold Tahoma and text (49,106,197) in Lucida Console.
        /// </summary>
        private Color m_PerformanceCaptionForeColor = Color.FromArgb(255, 50, 50 , 50);
        private Font m_PerformanceCaptionFont = new Font("Tahoma", 8.25F, FontStyle.Bold);

        private Color m_PerformanceText = Color.FromArgb(255, 49, 106, 197);
        private Font m_PerformanceTextFont = new Font("Lucida Console", 8.25F, FontStyle.Regular);

        /// <summary>
        /// The single viewer's back colour is (230,230,230), and its title gradient runs from
        /// (248,176,80) to (254,242,228). The active pair starts identical to the inactive pair, so
        /// the two states look the same until one of them is set.
        /// </summary>
        private Color m_SingleViewerBackColor = Color.FromArgb(255, 230, 230 ,230);
        private Color m_SingleViewerCaptionForeColor = Color.FromArgb(255, 50, 50, 50);
        private Font m_SingleViewerCaptionFont = new Font("Tahoma", 8.25F, FontStyle.Bold);
        private Color m_SingleViewerTitleBackColor = Color.FromArgb(248, 176, 80);
        private Color m_SingleViewerTitleBackColorGradient = Color.FromArgb(254, 242, 228);
        private Color m_SingleViewerActiveTitleBackColor = Color.FromArgb(248, 176, 80);
        private Color m_SingleViewerActiveTitleBackColorGradient = Color.FromArgb(254, 242, 228);
        /// <summary>
        /// Vertical blends top to bottom. Only the single viewer stores a mode; the preview and
        /// document title pairs hold colours only.
        /// </summary>
        private LinearGradientMode m_SingleViewerGradientMode = LinearGradientMode.Vertical;

        /// <summary>
        /// The preview draws white text on a title gradient from (40,80,120) to (160,184,216). Its
        /// text is 18-point bold Arial, the page number 8.25 and the description 9.75. Its active
        /// and inactive title pairs also start equal.
        /// </summary>
        private Color m_PreviewTextForeColor = Color.White;
        private Font m_PreviewTextFont = new Font("Arial", 18F, FontStyle.Bold);
        private Color m_PreviewPageNumberForeColor = Color.White;
        private Font m_PreviewPageNumberFont = new Font("Arial", 8.25F, FontStyle.Regular);
        private Color m_PreviewDescriptionForeColor = Color.White;
        private Font m_PreviewDescriptionFont = new Font("Arial", 9.75F, FontStyle.Regular);
        private Color m_PreviewTitleBackColor = Color.FromArgb(40, 80, 120);
        private Color m_PreviewTitleBackColorGradient = Color.FromArgb(160, 184, 216);
        private Color m_PreviewActiveTitleBackColor = Color.FromArgb(40, 80, 120);
        private Color m_PreviewActiveTitleBackColorGradient = Color.FromArgb(160, 184, 216);

        /// <summary>
        /// (160,160,160) is also the default page shadow and the colour GetColor returns for
        /// DisabledText.
        /// </summary>
        private Color m_ThumbnailViewerBackColor = Color.FromArgb(255, 160, 160, 160);

        /// <summary>
        /// The active document's back colour defaults to white and the others to (230,230,230). An
        /// unselected title blends (247,250,253) to (203,222,247); a selected one uses the orange
        /// pair (248,176,80) to (254,242,228) with a white caption.
        /// </summary>
        private Color m_ActiveDocumentBackColor = Color.White;
        private Color m_DocumentBackColor = Color.FromArgb(255, 230, 230, 230);
        private Color m_DocumentCaptionForeColor = Color.FromArgb(255, 50, 50, 50);
        private Font m_DocumentCaptionFont = new Font("Tahoma", 8.25F, FontStyle.Bold);
        private Color m_DocumentTitleBackColor = Color.FromArgb(247, 250, 253);
        private Color m_DocumentTitleBackColorGradient = Color.FromArgb(203, 222, 247);
        private Color m_SelectedDocumentCaptionForeColor = Color.White;
        private Color m_SelectedDocumentTitleBackColor = Color.FromArgb(248, 176, 80);
        private Color m_SelectedDocumentTitleBackColorGradient = Color.FromArgb(254, 242, 228);

        private Color m_PageBoundaryColor = Color.FromArgb(255, 50, 50, 50);
        private Color m_PageShadowColor = Color.FromArgb(255, 160, 160, 160);

        /// <summary>
        /// The page-number caption defaults to (49,106,197), and its InActiveDoc variant to
        /// (50,50,50). Both variants draw with the single Lucida Console font below.
        /// </summary>
        private Color m_PageNumberCaptionForeColor = Color.FromArgb(255, 49, 106, 197);
        private Color m_PageNumberCaptionForeColorInActiveDoc = Color.FromArgb(255, 50, 50, 50);
        private Font m_PageNumberCaptionFont = new Font("Lucida Console", 8.25F, FontStyle.Regular);

        /// <summary>
        /// Selection and lasso both default to (248,176,80), the same orange as the
        /// selected-document title. They are separate fields, so each can change on its own.
        /// </summary>
        private Color m_SelectionColor = Color.FromArgb(248, 176, 80);
        private Color m_LassoColor = Color.FromArgb(248, 176, 80);

        private Color m_ViewerScrollBarBackColor = Color.FromArgb(255, 230, 230, 230);

        /// <summary>
        /// Returns a constant for each listed value. Any other value, including an integer cast to
        /// DevExColors outside the named members, falls through to black. Control, DisabledControl
        /// and ReadOnly all give (230,230,230), the same value as the default DocumentBackColor,
        /// yet setting DocumentBackColor does not change GetColor(DevExColors.Control).
        /// </summary>
        public Color GetColor(DevExColors eDevExColors)
        {
            switch (eDevExColors)
            {
                case DevExColors.Control:
                    return Color.FromArgb(255, 230, 230, 230);
                case DevExColors.ControlText:
                    return Color.FromArgb(255, 50, 50, 50);
                case DevExColors.DisabledControl:
                    return Color.FromArgb(255, 230, 230, 230);
                case DevExColors.DisabledText:
                    return Color.FromArgb(255, 160, 160, 160);
                case DevExColors.HideSelection:
                    // HideSelection is a lighter blue than Highlight. Highlight's (49,106,197)
                    // equals the default BatchesListItems and PerformanceText colours.
                    return Color.FromArgb(255, 122, 150, 223);
                case DevExColors.Highlight:
                    return Color.FromArgb(255, 49, 106, 197);
                // Color.White is a named known colour, so == against FromArgb(255, 255, 255, 255)
                // is false even though the ARGB values match. Compare with ToArgb() when only the
                // channel values matter.
                case DevExColors.HighlightText:
                    return Color.White;
                case DevExColors.Info:
                    return Color.FromArgb(255, 255, 255, 225);
                case DevExColors.InfoText:
                    return Color.Black;
                case DevExColors.Menu:
                    return Color.White;
                case DevExColors.MenuText:
                    return Color.Black;
                case DevExColors.ReadOnly:
                    return Color.FromArgb(255, 230, 230, 230);
                case DevExColors.Window:
                    return Color.White;
                case DevExColors.WindowText:
                    return Color.Black;
                default:
                    return Color.Black;
            }
        }

        /// <summary>
        /// Each property below passes straight through to its field. A Font getter returns the
        /// stored reference itself, so every reader of this instance shares that object, and
        /// disposing it affects them all. A Color getter returns a copy of the struct.
        /// </summary>
        public Color BatchesListCaptionForeColor
        {
            get { return m_BatchesListCaptionForeColor; }
            set { m_BatchesListCaptionForeColor = value; }
        }
        public Font BatchesListCaptionFont
        {
            get { return m_BatchesListCaptionFont; }
            set { m_BatchesListCaptionFont = value; }
        }
        public Color BatchesListItems
        {
            get { return m_BatchesListItems; }
            set { m_BatchesListItems = value; }
        }
        public Font BatchesListItemsFont
        {
            get { return m_BatchesListItemsFont; }
            set { m_BatchesListItemsFont = value; }
        }
        public Color PerformanceCaptionForeColor
        {
            get { return m_PerformanceCaptionForeColor; }
            set { m_PerformanceCaptionForeColor = value; }
        }
        public Font PerformanceCaptionFont
        {
            get { return m_PerformanceCaptionFont; }
            set { m_PerformanceCaptionFont = value; }
        }
        public Color PerformanceText
        {
            get { return m_PerformanceText; }
            set { m_PerformanceText = value; }
        }
        public Font PerformanceTextFont
        {
            get { return m_PerformanceTextFont; }
            set { m_PerformanceTextFont = value; }
        }
        public Color SingleViewerBackColor
        {
            get { return m_SingleViewerBackColor; }
            set { m_SingleViewerBackColor = value; }
        }
        public Color SingleViewerCaptionForeColor
        {
            get { return m_SingleViewerCaptionForeColor; }
            set { m_SingleViewerCaptionForeColor = value; }
        }
        public Font SingleViewerCaptionFont
        {
            get { return m_SingleViewerCaptionFont; }
            set { m_SingleViewerCaptionFont = value; }
        }
        public Color SingleViewerTitleBackColor
        {
            get { return m_SingleViewerTitleBackColor; }
            set { m_SingleViewerTitleBackColor = value; }
        }
        public Color SingleViewerTitleBackColorGradient
        {
            get { return m_SingleViewerTitleBackColorGradient; }
            set { m_SingleViewerTitleBackColorGradient = value; }
        }
        public Color SingleViewerActiveTitleBackColor
        {
            get { return m_SingleViewerActiveTitleBackColor; }
            set { m_SingleViewerActiveTitleBackColor = value; }
        }
        public Color SingleViewerActiveTitleBackColorGradient
        {
            get { return m_SingleViewerActiveTitleBackColorGradient; }
            set { m_SingleViewerActiveTitleBackColorGradient = value; }
        }
        /// <summary>
        /// Accepts any LinearGradientMode, including the diagonal modes. The value is stored
        /// unchecked.
        /// </summary>
        public LinearGradientMode SingleViewerGradientMode
        {
            get { return m_SingleViewerGradientMode; }
            set { m_SingleViewerGradientMode = value; }
        }
        public Color PreviewTextForeColor
        {
            get { return m_PreviewTextForeColor; }
            set { m_PreviewTextForeColor = value; }
        }
        public Font PreviewTextFont
        {
            get { return m_PreviewTextFont; }
            set { m_PreviewTextFont = value; }
        }
        public Color PreviewPageNumberForeColor
        {
            get { return m_PreviewPageNumberForeColor; }
            set { m_PreviewPageNumberForeColor = value; }
        }
        public Font PreviewPageNumberFont
        {
            get { return m_PreviewPageNumberFont; }
            set { m_PreviewPageNumberFont = value; }
        }
        public Color PreviewDescriptionForeColor
        {
            get { return m_PreviewDescriptionForeColor; }
            set { m_PreviewDescriptionForeColor = value; }
        }
        public Font PreviewDescriptionFont
        {
            get { return m_PreviewDescriptionFont; }
            set { m_PreviewDescriptionFont = value; }
        }
        public Color PreviewTitleBackColor
        {
            get { return m_PreviewTitleBackColor; }
            set { m_PreviewTitleBackColor = value; }
        }
        public Color PreviewTitleBackColorGradient
        {
            get { return m_PreviewTitleBackColorGradient; }
            set { m_PreviewTitleBackColorGradient = value; }
        }
        public Color PreviewActiveTitleBackColor
        {
            get { return m_PreviewActiveTitleBackColor; }
            set { m_PreviewActiveTitleBackColor = value; }
        }
        public Color PreviewActiveTitleBackColorGradient
        {
            get { return m_PreviewActiveTitleBackColorGradient; }
            set { m_PreviewActiveTitleBackColorGradient = value; }
        }
        public Color ThumbnailViewerBackColor
        {
            get { return m_ThumbnailViewerBackColor; }
            set { m_ThumbnailViewerBackColor = value; }
        }
        public Color ActiveDocumentBackColor
        {
            get { return m_ActiveDocumentBackColor; }
            set { m_ActiveDocumentBackColor = value; }
        }
        public Color DocumentBackColor
        {
            get { return m_DocumentBackColor; }
            set { m_DocumentBackColor = value; }
        }
        public Color DocumentCaptionForeColor
        {
            get { return m_DocumentCaptionForeColor; }
            set { m_DocumentCaptionForeColor = value; }
        }
        public Font DocumentCaptionFont
        {
            get { return m_DocumentCaptionFont; }
            set { m_DocumentCaptionFont = value; }
        }
        public Color DocumentTitleBackColor
        {
            get { return m_DocumentTitleBackColor; }
            set { m_DocumentTitleBackColor = value; }
        }
        public Color DocumentTitleBackColorGradient
        {
            get { return m_DocumentTitleBackColorGradient; }
            set { m_DocumentTitleBackColorGradient = value; }
        }
        public Color SelectedDocumentCaptionForeColor
        {
            get { return m_SelectedDocumentCaptionForeColor; }
            set { m_SelectedDocumentCaptionForeColor = value; }
        }
        public Color SelectedDocumentTitleBackColor
        {
            get { return m_SelectedDocumentTitleBackColor; }
            set { m_SelectedDocumentTitleBackColor = value; }
        }
        public Color SelectedDocumentTitleBackColorGradient
        {
            get { return m_SelectedDocumentTitleBackColorGradient; }
            set { m_SelectedDocumentTitleBackColorGradient = value; }
        }
        public Color PageBoundaryColor
        {
            get { return m_PageBoundaryColor; }
            set { m_PageBoundaryColor = value; }
        }
        public Color PageShadowColor
        {
            get { return m_PageShadowColor; }
            set { m_PageShadowColor = value; }
        }
        /// <summary>
        /// The two page-number colours are independent fields; the class never picks between them,
        /// so the caller decides which one applies.
        /// </summary>
        public Color PageNumberCaptionForeColor
        {
            get { return m_PageNumberCaptionForeColor; }
            set { m_PageNumberCaptionForeColor = value; }
        }
        public Color PageNumberCaptionForeColorInActiveDoc
        {
            get { return m_PageNumberCaptionForeColorInActiveDoc; }
            set { m_PageNumberCaptionForeColorInActiveDoc = value; }
        }
        public Font PageNumberCaptionFont
        {
            get { return m_PageNumberCaptionFont; }
            set { m_PageNumberCaptionFont = value; }
        }
        public Color SelectionColor
        {
            get { return m_SelectionColor; }
            set { m_SelectionColor = value; }
        }
        public Color LassoColor
        {
            get { return m_LassoColor; }
            set { m_LassoColor = value; }
        }

        /// <summary>
        /// Defaults to opaque black built with FromArgb. Its channels match GetColor's Color.Black
        /// for InfoText, but the two still compare unequal with ==, because one is a named colour.
        /// </summary>
        public Color StatusBarForeColor
        {
            get { return m_StatusBarForeColor; }
            set { m_StatusBarForeColor = value; }
        }
        public Color ViewerScrollBarBackColor
        {
            get { return m_ViewerScrollBarBackColor; }
            set { m_ViewerScrollBarBackColor = value; }
        }
        /// <summary>
        /// Name reads and writes m_ThemeName, and ThemeCaption reads and writes m_ThemeCaption.
        /// Nothing keeps the two in step.
        /// </summary>
        public string Name
        {
            get { return m_ThemeName; }
            set { m_ThemeName = value; }
        }
        public string ThemeCaption
        {
            get { return m_ThemeCaption; }
            set { m_ThemeCaption = value; }
        }
    }
}
