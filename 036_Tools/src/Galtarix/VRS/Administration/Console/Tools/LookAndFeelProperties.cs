/*
 * Holds the colors, fonts and one gradient mode for the viewers named in its Category attributes,
 * with the defaults set in the field initializers. Save passes the instance to
 * TextSerializer.WriteFile and Load reads it back through TextDeserializer.ReadFile, both under
 * the root key LookAndFeelProperties. Serialize and Deserialize pair each field with a string key
 * through the toolkit's Serializer and Deserializer. When the settings file does not exist, Load
 * first writes a skeleton XML file with CreateEmptyFile, so the read has a file to open. Clone
 * gives a shallow copy: reassigning a property on the copy leaves the original unchanged.
 */
using System;
using System.Drawing;
using System.IO;
using System.Xml;
using Galtarix.Eclipse.Toolkit;

namespace Galtarix.VRS.Administration.Console.Tools
{
    /// <summary>
    /// Every public property except ClassVersion is a plain get/set over one private field, with no
    /// validation or change notification, so null or any other value is stored as given. The field
    /// initializers are the defaults that a new instance starts with.
    /// </summary>
    public class LookAndFeelProperties : ISerialize, ICloneable
    {
        /// <summary>
        /// Category names the group this property appears under in a PropertyGrid, so properties
        /// with the same string are listed together, such as the four Batches List Viewer entries.
        /// </summary>
        [System.ComponentModel.Category("Batches List Viewer")]
        public EclipseColor BatchesListCaptionForeColor
        {
            // Getters return the stored reference itself, not a copy, so a caller that keeps the
            // returned object shares it with this instance and with any clone of it.
            get { return m_BatchesListCaptionForeColor; }
            set { m_BatchesListCaptionForeColor = value; }
        }

        /// <summary>
        /// XmlIgnore only affects System.Xml.Serialization.XmlSerializer; Serialize and Deserialize
        /// below still write and read this font explicitly by key.
        /// </summary>
        [System.ComponentModel.Category("Batches List Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font BatchesListCaptionFont
        {
            get { return m_BatchesListCaptionFont; }
            set { m_BatchesListCaptionFont = value; }
        }

        [System.ComponentModel.Category("Batches List Viewer")]
        public EclipseColor BatchesListItems
        {
            get { return m_BatchesListItems; }
            set { m_BatchesListItems = value; }
        }

        [System.ComponentModel.Category("Batches List Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font BatchesListItemsFont
        {
            get { return m_BatchesListItemsFont; }
            set { m_BatchesListItemsFont = value; }
        }

        [System.ComponentModel.Category("Performance Viewer")]
        public EclipseColor PerformanceCaptionForeColor
        {
            get { return m_PerformanceCaptionForeColor; }
            set { m_PerformanceCaptionForeColor = value; }
        }

        [System.ComponentModel.Category("Performance Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font PerformanceCaptionFont
        {
            get { return m_PerformanceCaptionFont; }
            set { m_PerformanceCaptionFont = value; }
        }

        [System.ComponentModel.Category("Performance Viewer")]
        public EclipseColor PerformanceText
        {
            get { return m_PerformanceText; }
            set { m_PerformanceText = value; }
        }

        [System.ComponentModel.Category("Performance Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font PerformanceTextFont
        {
            get { return m_PerformanceTextFont; }
            set { m_PerformanceTextFont = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor SingleViewerBackColor
        {
            get { return m_SingleViewerBackColor; }
            set { m_SingleViewerBackColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor SingleViewerCaptionForeColor
        {
            get { return m_SingleViewerCaptionForeColor; }
            set { m_SingleViewerCaptionForeColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font SingleViewerCaptionFont
        {
            get { return m_SingleViewerCaptionFont; }
            set { m_SingleViewerCaptionFont = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor SingleViewerTitleBackColor
        {
            get { return m_SingleViewerTitleBackColor; }
            set { m_SingleViewerTitleBackColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor SingleViewerTitleBackColorGradient
        {
            get { return m_SingleViewerTitleBackColorGradient; }
            set { m_SingleViewerTitleBackColorGradient = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor SingleViewerActiveTitleBackColor
        {
            get { return m_SingleViewerActiveTitleBackColor; }
            set { m_SingleViewerActiveTitleBackColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor SingleViewerActiveTitleBackColorGradient
        {
            get { return m_SingleViewerActiveTitleBackColorGradient; }
            set { m_SingleViewerActiveTitleBackColorGradient = value; }
        }

        /// <summary>
        /// This is the only setting that is neither a color nor a font, and the only stored
        /// gradient direction; the other title gradient pairs have no mode of their own here.
        /// </summary>
        [System.ComponentModel.Category("Single Image Viewer")]
        public System.Drawing.Drawing2D.LinearGradientMode SingleViewerGradientMode
        {
            get { return m_SingleViewerGradientMode; }
            set { m_SingleViewerGradientMode = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor PreviewTextForeColor
        {
            get { return m_PreviewTextForeColor; }
            set { m_PreviewTextForeColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font PreviewTextFont
        {
            get { return m_PreviewTextFont; }
            set { m_PreviewTextFont = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor PreviewPageNumberForeColor
        {
            get { return m_PreviewPageNumberForeColor; }
            set { m_PreviewPageNumberForeColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font PreviewPageNumberFont
        {
            get { return m_PreviewPageNumberFont; }
            set { m_PreviewPageNumberFont = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor PreviewDescriptionForeColor
        {
            get { return m_PreviewDescriptionForeColor; }
            set { m_PreviewDescriptionForeColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font PreviewDescriptionFont
        {
            get { return m_PreviewDescriptionFont; }
            set { m_PreviewDescriptionFont = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor PreviewTitleBackColor
        {
            get { return m_PreviewTitleBackColor; }
            set { m_PreviewTitleBackColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor PreviewTitleBackColorGradient
        {
            get { return m_PreviewTitleBackColorGradient; }
            set { m_PreviewTitleBackColorGradient = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor PreviewActiveTitleBackColor
        {
            get { return m_PreviewActiveTitleBackColor; }
            set { m_PreviewActiveTitleBackColor = value; }
        }

        [System.ComponentModel.Category("Single Image Viewer")]
        public EclipseColor PreviewActiveTitleBackColorGradient
        {
            get { return m_PreviewActiveTitleBackColorGradient; }
            set { m_PreviewActiveTitleBackColorGradient = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor ThumbnailViewerBackColor
        {
            get { return m_ThumbnailViewerBackColor; }
            set { m_ThumbnailViewerBackColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor ActiveDocumentBackColor
        {
            get { return m_ActiveDocumentBackColor; }
            set { m_ActiveDocumentBackColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor DocumentBackColor
        {
            get { return m_DocumentBackColor; }
            set { m_DocumentBackColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor DocumentCaptionForeColor
        {
            get { return m_DocumentCaptionForeColor; }
            set { m_DocumentCaptionForeColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font DocumentCaptionFont
        {
            get { return m_DocumentCaptionFont; }
            set { m_DocumentCaptionFont = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor DocumentTitleBackColor
        {
            get { return m_DocumentTitleBackColor; }
            set { m_DocumentTitleBackColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor DocumentTitleBackColorGradient
        {
            get { return m_DocumentTitleBackColorGradient; }
            set { m_DocumentTitleBackColorGradient = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor SelectedDocumentCaptionForeColor
        {
            get { return m_SelectedDocumentCaptionForeColor; }
            set { m_SelectedDocumentCaptionForeColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor SelectedDocumentTitleBackColor
        {
            get { return m_SelectedDocumentTitleBackColor; }
            set { m_SelectedDocumentTitleBackColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor SelectedDocumentTitleBackColorGradient
        {
            get { return m_SelectedDocumentTitleBackColorGradient; }
            set { m_SelectedDocumentTitleBackColorGradient = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor PageBoundaryColor
        {
            get { return m_PageBoundaryColor; }
            set { m_PageBoundaryColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor PageShadowColor
        {
            get { return m_PageShadowColor; }
            set { m_PageShadowColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor PageNumberCaptionForeColor
        {
            get { return m_PageNumberCaptionForeColor; }
            set { m_PageNumberCaptionForeColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor PageNumberCaptionForeColorInActiveDoc
        {
            get { return m_PageNumberCaptionForeColorInActiveDoc; }
            set { m_PageNumberCaptionForeColorInActiveDoc = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        [System.Xml.Serialization.XmlIgnore]
        public Font PageNumberCaptionFont
        {
            get { return m_PageNumberCaptionFont; }
            set { m_PageNumberCaptionFont = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor SelectionColor
        {
            get { return m_SelectionColor; }
            set { m_SelectionColor = value; }
        }

        [System.ComponentModel.Category("Thumbnail Viewer")]
        public EclipseColor LassoColor
        {
            get { return m_LassoColor; }
            set { m_LassoColor = value; }
        }

        [System.ComponentModel.Category("Viewer's ScrollBar")]
        public EclipseColor ViewerScrollBarBackColor
        {
            get { return m_ViewerScrollBarBackColor; }
            set { m_ViewerScrollBarBackColor = value; }
        }

        [System.ComponentModel.Category("Main Form")]
        public EclipseColor StatusBarForeColor
        {
            get { return m_StatusBarForeColor; }
            set { m_StatusBarForeColor = value; }
        }

        /// <summary>
        /// Color.FromArgb with three arguments sets alpha to 255, so the status bar default is
        /// opaque black; Deserialize falls back to this same value when its key cannot be read.
        /// </summary>
        private EclipseColor m_StatusBarForeColor = new EclipseColor(Color.FromArgb(0x00, 0x00, 0x00));

        // Batches list viewer properties – Caption
        private EclipseColor m_BatchesListCaptionForeColor = new EclipseColor(DevExColors.ControlText);
        /// <summary>
        /// Each instance creates its own GDI+ Font objects; 8.25F is in points because this Font
        /// constructor takes no GraphicsUnit.
        /// </summary>
        private Font m_BatchesListCaptionFont = new Font("Tahoma", 8.25F, FontStyle.Bold);

        // Batches list viewer properties – Items
        private EclipseColor m_BatchesListItems = new EclipseColor(DevExColors.Highlight);
        /// <summary>
        /// Item text uses the fixed-width Lucida Console at the same 8.25 size as the bold Tahoma
        /// captions; the performance viewer and the page number caption repeat these same font
        /// choices.
        /// </summary>
        private Font m_BatchesListItemsFont = new Font("Lucida Console", 8.25F, FontStyle.Regular);

        // Performance viewer properties – Caption
        private EclipseColor m_PerformanceCaptionForeColor = new EclipseColor(DevExColors.ControlText);
        private Font m_PerformanceCaptionFont = new Font("Tahoma", 8.25F, FontStyle.Bold);

        // Performance viewer properties – Items
        private EclipseColor m_PerformanceText = new EclipseColor(DevExColors.Highlight);
        private Font m_PerformanceTextFont = new Font("Lucida Console", 8.25F, FontStyle.Regular);

        // Single Image Viewer properties - Items
        private EclipseColor m_SingleViewerBackColor = new EclipseColor(DevExColors.Control);

        private EclipseColor m_SingleViewerCaptionForeColor = new EclipseColor(DevExColors.ControlText);
        private Font m_SingleViewerCaptionFont = new Font("Tahoma", 8.25F, FontStyle.Bold);
        private EclipseColor m_SingleViewerTitleBackColor = new EclipseColor(Color.FromArgb(0xF8, 0xB0, 0x50));
        private EclipseColor m_SingleViewerTitleBackColorGradient = new EclipseColor(Color.FromArgb(0xFE, 0xF2, 0xE4));
        /// <summary>
        /// Vertical is the default direction for the single viewer title gradient, the one gradient
        /// mode this class stores.
        /// </summary>
        private System.Drawing.Drawing2D.LinearGradientMode m_SingleViewerGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;

        /// <summary>
        /// The active title pair starts with the same two values as the inactive pair above, so
        /// both look alike until one of them is changed.
        /// </summary>
        private EclipseColor m_SingleViewerActiveTitleBackColor = new EclipseColor(Color.FromArgb(0xF8, 0xB0, 0x50));
        private EclipseColor m_SingleViewerActiveTitleBackColorGradient = new EclipseColor(Color.FromArgb(0xFE, 0xF2, 0xE4));

        /// <summary>
        /// The preview text, page number and description colors all default to opaque white, and
        /// their Arial fonts differ only in size and style: 18 bold, 8.25 regular and 9.75 regular.
        /// </summary>
        private EclipseColor m_PreviewTextForeColor = new EclipseColor(Color.FromArgb(0xFF, 0xFF, 0xFF));
        private Font m_PreviewTextFont = new Font("Arial", 18.0F, FontStyle.Bold);

        private EclipseColor m_PreviewPageNumberForeColor = new EclipseColor(Color.FromArgb(0xFF, 0xFF, 0xFF));
        private Font m_PreviewPageNumberFont = new Font("Arial", 8.25F, FontStyle.Regular);

        private EclipseColor m_PreviewDescriptionForeColor = new EclipseColor(Color.FromArgb(0xFF, 0xFF, 0xFF));
        private Font m_PreviewDescriptionFont = new Font("Arial", 9.75F, FontStyle.Regular);

        private EclipseColor m_PreviewTitleBackColor = new EclipseColor(Color.FromArgb(0x28, 0x50, 0x78));
        private EclipseColor m_PreviewTitleBackColorGradient = new EclipseColor(Color.FromArgb(0xA0, 0xB8, 0xD8));

        /// <summary>
        /// As with the single viewer, the active preview title pair copies the inactive preview
        /// pair's defaults.
        /// </summary>
        private EclipseColor m_PreviewActiveTitleBackColor = new EclipseColor(Color.FromArgb(0x28, 0x50, 0x78));
        private EclipseColor m_PreviewActiveTitleBackColorGradient = new EclipseColor(Color.FromArgb(0xA0, 0xB8, 0xD8));

        // Thumbnail Viewer properties - Items
        private EclipseColor m_ThumbnailViewerBackColor = new EclipseColor(DevExColors.DisabledText);

        /// <summary>
        /// These defaults come from DevExColors members rather than fixed RGB values, so each field
        /// takes whatever value those members give when the instance is constructed.
        /// </summary>
        private EclipseColor m_ActiveDocumentBackColor = new EclipseColor(DevExColors.HighlightText);
        private EclipseColor m_DocumentBackColor = new EclipseColor(DevExColors.DisabledControl);
        private EclipseColor m_DocumentCaptionForeColor = new EclipseColor(DevExColors.ControlText);
        private Font m_DocumentCaptionFont = new Font("Tahoma", 8.25F, FontStyle.Bold);
        private EclipseColor m_DocumentTitleBackColor = new EclipseColor(Color.FromArgb(0xF7, 0xFA, 0xFD));
        private EclipseColor m_DocumentTitleBackColorGradient = new EclipseColor(Color.FromArgb(0xCB, 0xDE, 0xF7));

        private EclipseColor m_SelectedDocumentCaptionForeColor = new EclipseColor(DevExColors.HighlightText);
        /// <summary>
        /// The selected document title pair starts from the same two values as the single viewer
        /// title pair.
        /// </summary>
        private EclipseColor m_SelectedDocumentTitleBackColor = new EclipseColor(Color.FromArgb(0xF8, 0xB0, 0x50));
        private EclipseColor m_SelectedDocumentTitleBackColorGradient = new EclipseColor(Color.FromArgb(0xFE, 0xF2, 0xE4));

        private EclipseColor m_PageBoundaryColor = new EclipseColor(DevExColors.ControlText);
        private EclipseColor m_PageShadowColor = new EclipseColor(DevExColors.DisabledText);
        private EclipseColor m_PageNumberCaptionForeColor = new EclipseColor(DevExColors.Highlight);
        private EclipseColor m_PageNumberCaptionForeColorInActiveDoc = new EclipseColor(DevExColors.ControlText);
        private Font m_PageNumberCaptionFont = new Font("Lucida Console", 8.25F, FontStyle.Regular);
        /// <summary>
        /// Selection and lasso share their default with the selected title color, but each field
        /// holds its own EclipseColor object, so replacing or changing one leaves the others as
        /// they were.
        /// </summary>
        private EclipseColor m_SelectionColor = new EclipseColor(Color.FromArgb(0xF8, 0xB0, 0x50));
        private EclipseColor m_LassoColor = new EclipseColor(Color.FromArgb(0xF8, 0xB0, 0x50));
        private EclipseColor m_ViewerScrollBarBackColor = new EclipseColor(DevExColors.Control);

        #region ISerializable members

        /// <summary>
        /// CreateEmptyFile writes this value into the Version element, so a skeleton file for this
        /// class carries "1". Browsable(false) keeps it out of the property grid.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public int ClassVersion
        {
            get { return 1; }
        }

        /// <summary>
        /// Writes every field under a key equal to its property name, group by group. These strings
        /// are the contract with Deserialize, so a key changed on one side must be changed on the
        /// other to keep the two in step.
        /// </summary>
        public void Serialize(Serializer serializer)
        {
            // Main form.
            serializer.Write("StatusBarForeColor", m_StatusBarForeColor);

            // Batches list viewer.
            serializer.Write("BatchesListCaptionForeColor", m_BatchesListCaptionForeColor);
            serializer.Write("BatchesListCaptionFont", m_BatchesListCaptionFont);
            serializer.Write("BatchesListItems", m_BatchesListItems);
            serializer.Write("BatchesListItemsFont", m_BatchesListItemsFont);

            // Performance viewer.
            serializer.Write("PerformanceCaptionForeColor", m_PerformanceCaptionForeColor);
            serializer.Write("PerformanceCaptionFont", m_PerformanceCaptionFont);
            serializer.Write("PerformanceText", m_PerformanceText);
            serializer.Write("PerformanceTextFont", m_PerformanceTextFont);

            // Single Viewer.
            serializer.Write("SingleViewerBackColor", m_SingleViewerBackColor);
            serializer.Write("SingleViewerCaptionForeColor", m_SingleViewerCaptionForeColor);
            serializer.Write("SingleViewerCaptionFont", m_SingleViewerCaptionFont);
            serializer.Write("SingleViewerTitleBackColor", m_SingleViewerTitleBackColor);
            serializer.Write("SingleViewerTitleBackColorGradient", m_SingleViewerTitleBackColorGradient);
            serializer.Write("SingleViewerActiveTitleBackColor", m_SingleViewerActiveTitleBackColor);
            serializer.Write("SingleViewerActiveTitleBackColorGradient", m_SingleViewerActiveTitleBackColorGradient);
            // The gradient mode is the only enum value written; Deserialize reads it back with the
            // same LinearGradientMode type argument.
            serializer.Write("SingleViewerGradientMode", m_SingleViewerGradientMode);

            // The preview settings are written inside the single viewer group, matching their
            // Single Image Viewer category.
            serializer.Write("PreviewTextForeColor", m_PreviewTextForeColor);
            serializer.Write("PreviewTextFont", m_PreviewTextFont);
            serializer.Write("PreviewPageNumberForeColor", m_PreviewPageNumberForeColor);
            serializer.Write("PreviewPageNumberFont", m_PreviewPageNumberFont);
            serializer.Write("PreviewDescriptionForeColor", m_PreviewDescriptionForeColor);
            serializer.Write("PreviewDescriptionFont", m_PreviewDescriptionFont);
            serializer.Write("PreviewTitleBackColor", m_PreviewTitleBackColor);
            serializer.Write("PreviewTitleBackColorGradient", m_PreviewTitleBackColorGradient);
            serializer.Write("PreviewActiveTitleBackColor", m_PreviewActiveTitleBackColor);
            serializer.Write("PreviewActiveTitleBackColorGradient", m_PreviewActiveTitleBackColorGradient);

            // Thumbnail Viewer.
            serializer.Write("ThumbnailViewerBackColor", m_ThumbnailViewerBackColor);
            serializer.Write("ActiveDocumentBackColor", m_ActiveDocumentBackColor);

            serializer.Write("DocumentBackColor", m_DocumentBackColor);
            serializer.Write("DocumentCaptionForeColor", m_DocumentCaptionForeColor);
            serializer.Write("DocumentCaptionFont", m_DocumentCaptionFont);
            serializer.Write("DocumentTitleBackColor", m_DocumentTitleBackColor);
            serializer.Write("DocumentTitleBackColorGradient", m_DocumentTitleBackColorGradient);

            serializer.Write("SelectedDocumentCaptionForeColor", m_SelectedDocumentCaptionForeColor);
            serializer.Write("SelectedDocumentTitleBackColor", m_SelectedDocumentTitleBackColor);
            serializer.Write("SelectedDocumentTitleBackColorGradient", m_SelectedDocumentTitleBackColorGradient);

            serializer.Write("PageBoundaryColor", m_PageBoundaryColor);
            serializer.Write("PageShadowColor", m_PageShadowColor);
            serializer.Write("PageNumberCaptionForeColor", m_PageNumberCaptionForeColor);
            serializer.Write("PageNumberCaptionForeColorInActiveDoc", m_PageNumberCaptionForeColorInActiveDoc);
            serializer.Write("PageNumberCaptionFont", m_PageNumberCaptionFont);
            serializer.Write("SelectionColor", m_SelectionColor);
            serializer.Write("LassoColor", m_LassoColor);
            serializer.Write("ViewerScrollBarBackColor", m_ViewerScrollBarBackColor);
        }

        /// <summary>
        /// Reads the keys written by Serialize in the same order and replaces each field with the
        /// value read. classVersion is never consulted, so every file is read as if it had the
        /// current set of keys.
        /// </summary>
        public void Deserialize(Deserializer deserializer, int classVersion)
        {
            // Only this read is wrapped. If reading the status bar color throws for any reason,
            // the field falls back to opaque black, the same as its initializer, and reading goes
            // on.
            try
            {
                // Main form.
                m_StatusBarForeColor = deserializer.Read<EclipseColor>("StatusBarForeColor");
            }
            catch
            {
                m_StatusBarForeColor = new EclipseColor(Color.FromArgb(0x00, 0x00, 0x00));
            }

            // Batches list viewer.
            m_BatchesListCaptionForeColor = deserializer.Read<EclipseColor>("BatchesListCaptionForeColor");
            // None of the later reads is guarded. An exception from any of them leaves the method:
            // fields assigned before it keep the values read, and the later ones keep what they
            // held before the call.
            m_BatchesListCaptionFont = deserializer.Read<Font>("BatchesListCaptionFont");
            m_BatchesListItems = deserializer.Read<EclipseColor>("BatchesListItems");
            m_BatchesListItemsFont = deserializer.Read<Font>("BatchesListItemsFont");

            // Performance viewer.
            m_PerformanceCaptionForeColor = deserializer.Read<EclipseColor>("PerformanceCaptionForeColor");
            m_PerformanceCaptionFont = deserializer.Read<Font>("PerformanceCaptionFont");
            m_PerformanceText = deserializer.Read<EclipseColor>("PerformanceText");
            m_PerformanceTextFont = deserializer.Read<Font>("PerformanceTextFont");

            // Single Viewer.
            m_SingleViewerBackColor = deserializer.Read<EclipseColor>("SingleViewerBackColor");
            m_SingleViewerCaptionForeColor = deserializer.Read<EclipseColor>("SingleViewerCaptionForeColor");
            m_SingleViewerCaptionFont = deserializer.Read<Font>("SingleViewerCaptionFont");
            m_SingleViewerTitleBackColor = deserializer.Read<EclipseColor>("SingleViewerTitleBackColor");
            m_SingleViewerTitleBackColorGradient = deserializer.Read<EclipseColor>("SingleViewerTitleBackColorGradient");
            m_SingleViewerActiveTitleBackColor = deserializer.Read<EclipseColor>("SingleViewerActiveTitleBackColor");
            m_SingleViewerActiveTitleBackColorGradient = deserializer.Read<EclipseColor>("SingleViewerActiveTitleBackColorGradient");
            m_SingleViewerGradientMode = deserializer.Read<System.Drawing.Drawing2D.LinearGradientMode>("SingleViewerGradientMode");

            m_PreviewTextForeColor = deserializer.Read<EclipseColor>("PreviewTextForeColor");
            m_PreviewTextFont = deserializer.Read<Font>("PreviewTextFont");
            m_PreviewPageNumberForeColor = deserializer.Read<EclipseColor>("PreviewPageNumberForeColor");
            m_PreviewPageNumberFont = deserializer.Read<Font>("PreviewPageNumberFont");
            m_PreviewDescriptionForeColor = deserializer.Read<EclipseColor>("PreviewDescriptionForeColor");
            m_PreviewDescriptionFont = deserializer.Read<Font>("PreviewDescriptionFont");
            m_PreviewTitleBackColor = deserializer.Read<EclipseColor>("PreviewTitleBackColor");
            m_PreviewTitleBackColorGradient = deserializer.Read<EclipseColor>("PreviewTitleBackColorGradient");
            m_PreviewActiveTitleBackColor = deserializer.Read<EclipseColor>("PreviewActiveTitleBackColor");
            m_PreviewActiveTitleBackColorGradient = deserializer.Read<EclipseColor>("PreviewActiveTitleBackColorGradient");


            // Thumbnail Viewer.
            m_ThumbnailViewerBackColor = deserializer.Read<EclipseColor>("ThumbnailViewerBackColor");
            m_ActiveDocumentBackColor = deserializer.Read<EclipseColor>("ActiveDocumentBackColor");

            m_DocumentBackColor = deserializer.Read<EclipseColor>("DocumentBackColor");
            m_DocumentCaptionForeColor = deserializer.Read<EclipseColor>("DocumentCaptionForeColor");
            m_DocumentCaptionFont = deserializer.Read<Font>("DocumentCaptionFont");
            m_DocumentTitleBackColor = deserializer.Read<EclipseColor>("DocumentTitleBackColor");
            m_DocumentTitleBackColorGradient = deserializer.Read<EclipseColor>("DocumentTitleBackColorGradient");

            m_SelectedDocumentCaptionForeColor = deserializer.Read<EclipseColor>("SelectedDocumentCaptionForeColor");
            m_SelectedDocumentTitleBackColor = deserializer.Read<EclipseColor>("SelectedDocumentTitleBackColor");
            m_SelectedDocumentTitleBackColorGradient = deserializer.Read<EclipseColor>("SelectedDocumentTitleBackColorGradient");

            m_PageBoundaryColor = deserializer.Read<EclipseColor>("PageBoundaryColor");
            m_PageShadowColor = deserializer.Read<EclipseColor>("PageShadowColor");
            m_PageNumberCaptionForeColor = deserializer.Read<EclipseColor>("PageNumberCaptionForeColor");
            m_PageNumberCaptionForeColorInActiveDoc = deserializer.Read<EclipseColor>("PageNumberCaptionForeColorInActiveDoc");
            m_PageNumberCaptionFont = deserializer.Read<Font>("PageNumberCaptionFont");
            m_SelectionColor = deserializer.Read<EclipseColor>("SelectionColor");
            m_LassoColor = deserializer.Read<EclipseColor>("LassoColor");
            // The last read matches the last write. Adding a setting needs a field, a property, a
            // Write in Serialize and a Read here under the same key.
            m_ViewerScrollBarBackColor = deserializer.Read<EclipseColor>("ViewerScrollBarBackColor");
        }

        #endregion ISerializable members

        /// <summary>
        /// Loads the class from a file.
        /// </summary>
        /// <param name="fileName">The name of the file to load.</param>
        /// <returns>A new instance of the class with contents from the file.</returns>
        public static LookAndFeelProperties Load(string fileName)
        {
            // Only a missing file is replaced by a skeleton; an existing file, even one with an
            // empty Members element, is read as it is.
            if (!File.Exists(fileName))
            {
                // The root key passed here is the one ReadFile below and Save use, so the skeleton
                // and saved files share one layout.
                CreateEmptyFile<LookAndFeelProperties>(fileName, "LookAndFeelProperties");
            }
            // Returns the instance that ReadFile builds from the node under the
            // LookAndFeelProperties key.
            return TextDeserializer.ReadFile<LookAndFeelProperties>(fileName, "LookAndFeelProperties");
        }

        /// <summary>
        /// Create empty file.
        /// </summary>
        /// <typeparam name="T">The generic object param.</typeparam>
        /// <param name="fileName">The file name.</param>
        /// <param name="keyName">The serialized root key name.</param>
        public static void CreateEmptyFile<T>(string fileName, string keyName)
        {
            // Builds a minimal serializer file by hand: an XML declaration, then a SerializedRoot
            // element, then an element named keyName holding Class, Version and an empty Members
            // element. For example, with T = LookAndFeelProperties and keyName
            // "LookAndFeelProperties", Class holds "LookAndFeelProperties" and Version holds "1".
            XmlDocument document = new XmlDocument();
            // Declares version 1.0 and utf-8 encoding; the null argument leaves out the standalone
            // attribute.
            document.AppendChild(document.CreateXmlDeclaration("1.0", "utf-8", null));

            XmlNode parent = document.AppendChild(document.CreateElement("SerializedRoot"));
            XmlNode node = parent.AppendChild(document.CreateElement(keyName));
            // typeof(T).Name is the short type name, without its namespace.
            node.AppendChild(document.CreateElement("Class")).AppendChild(document.CreateTextNode(typeof(T).Name));
            // T must have a parameterless constructor for Activator.CreateInstance<T> and must
            // implement ISerialize, or the cast throws InvalidCastException. An instance is built
            // here only to read its ClassVersion.
            node.AppendChild(document.CreateElement("Version")).AppendChild(document.CreateTextNode(((ISerialize)Activator.CreateInstance<T>()).ClassVersion.ToString()));
            // Members is left empty, so the file holds no setting values.
            node.AppendChild(document.CreateElement("Members"));

            // XmlDocument.Save creates the file, or overwrites any file already at that path.
            document.Save(fileName);
        }

        /// <summary>
        /// Saves the current instance of LookAndFeelProperties to the specified file.
        /// </summary>
        /// <param name="fileName">The name of the file to save.</param>
        public void Save(string fileName)
        {
            // Writes under the same root key that Load reads, so a file saved here can be loaded
            // back with Load.
            TextSerializer.WriteFile(fileName, "LookAndFeelProperties", this);
        }

        #region ICloneable Members

        /// <summary>
        /// Creates a shallow copy of the current instance of LookAndFeelProperties.
        /// </summary>
        /// <returns>A new instance of LookAndFeelProperties with contents copied from the current instance.</returns>
        public object Clone()
        {
            // MemberwiseClone copies field references, so the clone and the original point at the
            // same EclipseColor and Font objects. Reassigning a property on either side leaves the
            // other unchanged, but a change made inside a shared object, or disposing a shared
            // Font, is seen by both.
            return this.MemberwiseClone();
        }

        #endregion
    }
}
