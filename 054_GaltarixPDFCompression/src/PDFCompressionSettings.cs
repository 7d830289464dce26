/*
 * Holds one set of compression options in two stores. The image-encoder options (picture
 * detection, qualities, sensitivity, white balance, JBIG2 and JPEG-2000 switches, PdfA) live in a
 * wrapped Galtarix.Evrs.CompressionSettings object and are read and written straight through. The
 * page-handling options (saved intermediates, their folder, size and DPI caps, Dalrifen switches
 * and quality, excluded pages, text placement) live in this class's own fields.
 * EvrsCompressionSetting hands out the wrapped object itself, so anything set through the
 * forwarding properties is what a consumer of that object sees.
 */
using Galtarix.Evrs;

namespace Galtarix.PDFCompression
{
    public class PDFCompressionSettings : IPDFCompressionSettings
    {
        /// <summary>
        /// Field initializers run before this body, so the wrapped settings already exist here;
        /// this turns JPEG-2000 for pictures on for every new instance, whatever the wrapped
        /// object's own default is.
        /// </summary>
        public PDFCompressionSettings()
        {
            m_oEvrsCompressionSettings.UseJp2ForPictures = true;
        }

        // CompressionSettings -> IPDFCompressionSettings

        public bool PictureDetection
        {
            get
            {
                return m_oEvrsCompressionSettings.PictureDetection;
            }
            set
            {
                m_oEvrsCompressionSettings.PictureDetection = value;
            }
        }

        /// <summary>
        /// Forwarded unchanged with no range check in this class, so values reach the wrapped
        /// settings exactly as given; the same holds for the other forwarding properties.
        /// </summary>
        public int PictureQuality
        {
            get
            {
                return m_oEvrsCompressionSettings.PictureQuality;
            }
            set
            {
                m_oEvrsCompressionSettings.PictureQuality = value;
            }
        }

        public int BackgroundQuality
        {
            get
            {
                return m_oEvrsCompressionSettings.BackgroundQuality;
            }
            set
            {
                m_oEvrsCompressionSettings.BackgroundQuality = value;
            }
        }

        public int Sensitivity
        {
            get
            {
                return m_oEvrsCompressionSettings.Sensitivity;
            }
            set
            {
                m_oEvrsCompressionSettings.Sensitivity = value;
            }
        }

        public bool WhiteBalance
        {
            get
            {
                return m_oEvrsCompressionSettings.WhiteBalance;
            }
            set
            {
                m_oEvrsCompressionSettings.WhiteBalance = value;
            }
        }

        public double Jbig2Quality
        {
            get => m_oEvrsCompressionSettings.Jbig2Quality;
            set => m_oEvrsCompressionSettings.Jbig2Quality = value;
        }

        public double Jbig2Weight
        {
            get => m_oEvrsCompressionSettings.Jbig2Weight;
            set => m_oEvrsCompressionSettings.Jbig2Weight = value;
        }

        public bool UseJbig2
        {
            get
            {
                return m_oEvrsCompressionSettings.UseJbig2;
            }
            set
            {
                m_oEvrsCompressionSettings.UseJbig2 = value;
            }
        }

        public bool UseJp2ForLr
        {
            get
            {
                return m_oEvrsCompressionSettings.UseJp2ForLr;
            }
            set
            {
                m_oEvrsCompressionSettings.UseJp2ForLr = value;
            }
        }

        public bool UseJp2ForPictures
        {
            get
            {
                return m_oEvrsCompressionSettings.UseJp2ForPictures;
            }
            set
            {
                m_oEvrsCompressionSettings.UseJp2ForPictures = value;
            }
        }

        /// <summary>
        /// From here on, values are held in this class and never copied into the wrapped object;
        /// TextUnderImage starts true while the other flags start false.
        /// </summary>
        public bool TextUnderImage
        {
            get
            {
                return m_bTextUnderImage;
            }
            set
            {
                m_bTextUnderImage = value;
            }
        }

        public bool SaveOriginalPages
        {
            get
            {
                return m_bSaveOriginalPages;
            }
            set
            {
                m_bSaveOriginalPages = value;
            }
        }

        public bool SaveCompositeImages
        {
            get
            {
                return m_bSaveCompositeImages;
            }
            set
            {
                m_bSaveCompositeImages = value;
            }
        }

        public bool SaveCompressedPages
        {
            get
            {
                return m_bSaveCompressedPages;
            }
            set
            {
                m_bSaveCompressedPages = value;
            }
        }

        /// <summary>
        /// Empty by default; nothing in this class checks that the folder exists.
        /// </summary>
        public string IntermediateDataFolderPath
        {
            get
            {
                return m_strIntermediateDataFolderPath;
            }
            set
            {
                m_strIntermediateDataFolderPath = value;
            }
        }

        /// <summary>
        /// Defaults to 7000, and MaxDPI below to 600; neither is validated here.
        /// </summary>
        public int MaxCompositeImageSize
        {
            get
            {
                return m_nMaxCompositeImageSize;
            }
            set
            {
                m_nMaxCompositeImageSize = value;
            }
        }

        public int MaxDPI
        {
            get
            {
                return m_nMaxDPI;
            }
            set
            {
                m_nMaxDPI = value;
            }
        }

        public bool EnableDalrifenJbig2
        {
            get
            {
                return m_bEnableDalrifenJbig2;
            }
            set
            {
                m_bEnableDalrifenJbig2 = value;
            }
        }

        /// <summary>
        /// Defaults to Medium (3); any enum value is accepted, including an integer cast to the
        /// enum that names no member.
        /// </summary>
        public DorvolinPdfDLCompressionQuality DLCompressionQuality
        {
            get
            {
                return m_eDLCompressionQuality;
            }
            set
            {
                m_eDLCompressionQuality = value;
            }
        }

        public bool EnableDLCompression
        {
            get
            {
                return m_bEnableDLCompression;
            }
            set
            {
                m_bEnableDLCompression = value;
            }
        }

        /// <summary>
        /// The setter replaces null with an empty array, so the getter never returns null; for
        /// example, setting null and reading back gives a zero-length array. The getter returns the
        /// stored array itself, so a caller changing its elements changes these settings.
        /// </summary>
        public int[] ExcludePages
        {
            get
            {
                return m_aExcludePages;
            }
            set
            {
                m_aExcludePages = value;
                if (m_aExcludePages is null)
                {
                    m_aExcludePages = new int[0];
                }
            }
        }

        /// <summary>
        /// Not part of IPDFCompressionSettings, so it is reachable only through this class type; it
        /// forwards to the wrapped settings like the encoder properties above.
        /// </summary>
        public bool PdfA
        {
            get
            {
                return m_oEvrsCompressionSettings.PdfA;
            }
            set
            {
                m_oEvrsCompressionSettings.PdfA = value;
            }
        }

        // IPDFCompressionSettings -> CompressionSettings
        public CompressionSettings EvrsCompressionSetting => m_oEvrsCompressionSettings;

        private bool m_bSaveOriginalPages = false;
        private bool m_bSaveCompositeImages = false;
        private bool m_bSaveCompressedPages = false;
        private bool m_bEnableDalrifenJbig2 = false;
        private bool m_bEnableDLCompression = false;
        /// <summary>
        /// Created once with the instance and never replaced, so EvrsCompressionSetting always
        /// returns this same object.
        /// </summary>
        private Galtarix.Evrs.CompressionSettings m_oEvrsCompressionSettings = new CompressionSettings();
        private bool m_bTextUnderImage = true;
        private string m_strIntermediateDataFolderPath = "";
        private int m_nMaxCompositeImageSize = 7000;
        private int m_nMaxDPI = 600;
        private DorvolinPdfDLCompressionQuality m_eDLCompressionQuality = DorvolinPdfDLCompressionQuality.Medium;
        private int[] m_aExcludePages = new int[0];
    }
}
