using System;
using System.Runtime.InteropServices;

namespace Galtarix.PDFCompression
{
    /// <summary>
    /// Represents the PDF Compression Settings
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("7D1328AC-65BF-475E-B00C-5BCE6FE0DDA4")]
    [ComVisible(true)]
    public interface IPDFCompressionSettings
    {
        /// <summary>
        /// Enable/Disable picture(photo) detection and compression using JPEG-2000.
        /// </summary>
        bool PictureDetection
        {
            get;
            set;
        }

        /// <summary>
        /// The quality of compressed picture.
        /// If this value is bigger, the compressed picture quality gets better.
        /// Valid range: [10,100]
        /// </summary>
        int PictureQuality
        {
            get;
            set;
        }

        /// <summary>
        /// The quality of compressed background image
        /// If this value is bigger, the compressed image quality gets better.
        /// Valid range: [10,100]
        /// </summary>
        int BackgroundQuality
        {
            get;
            set;
        }

        /// <summary>
        /// The sensitivity of compressor to the text part.
        /// This value affects the image difference between the original and
        /// compressed ones. If this value is bigger, the effective text area
        /// is also bigger and the compressed image quality may be better.
        /// However, if it is too big, the compressed image may contain too many
        /// black dots and the compress ratio may be degraded.
        /// Valid range: [-2,1]
        /// </summary>
        int Sensitivity
        {
            // Range [-2,1], as documented above.
            get;
            set;
        }

        /// <summary>
        /// White balance brightens the light area and distinguishes the text area
        /// from the background. If your image contains too many black noises, you may
        /// reduce the noise by turning this option on. However, the image contrast can be 
        /// degraded.
        /// </summary>
        bool WhiteBalance
        {
            get;
            set;
        }

        /// <summary>
        /// Control J2 quality of text in color.
        /// Valid range: [0.001, 0.5]
        /// where 0.001 corresponds to High quality and 0.5 corresponds to low quality.
        /// </summary>
        double Jbig2Quality
        {
            get;
            set;
        }

        /// <summary>
        /// Turn on/off the squiggle checking in loss-less mode only.
        /// </summary>
        double Jbig2Weight
        {
            get;
            set;
        }

        /// <summary>
        /// Turn on/off the jbig2 encoding
        /// </summary>
        bool UseJbig2
        {
            get;
            set;
        }

        /// <summary>
        /// Turn on/off the use of JPEG-2000 to encode line-art.
        /// </summary>
        bool UseJp2ForLr
        {
            get;
            set;
        }

        /// <summary>
        /// Turn on/off the use of JPEG-2000 to encode picture(photo).
        /// </summary>
        bool UseJp2ForPictures
        {
            get;
            set;
        }

        /// <summary>
        /// Specify whether text to be located under/above image
        /// </summary>
        bool TextUnderImage
        {
            get;
            set;
        }

        /// <summary>
        /// Specify to save the original page as PDF document in the specified folder.
        /// </summary>
        bool SaveOriginalPages
        {
            get;
            set;
        }

        /// <summary>
        /// Specify to save the intermediate data in the specified folder.
        /// </summary>
        bool SaveCompositeImages
        {
            get;
            set;
        }

        /// <summary>
        /// Specify to save the intermediate data in the specified folder.
        /// </summary>
        bool SaveCompressedPages
        {
            get;
            set;
        }

        /// <summary>
        /// Specify where to save the intermediate data to.
        /// </summary>
        string IntermediateDataFolderPath
        {
            get;
            set;
        }

        /// <summary>
        /// Composite Image max size
        /// </summary>
        int MaxCompositeImageSize
        {
            get;
            set;
        }

        /// <summary>
        /// Composite Image max dpi
        /// </summary>
        int MaxDPI
        {
            get;
            set;
        }

        /// <summary>
        /// Create PDF with black and white images as JB2 (the Dalrifen engine will still use EVRS JB2 to create composite images)
        /// </summary>
        bool EnableDalrifenJbig2
        {
            get;
            set;
        }

        /// <summary>
        /// Quality settings for Dalrifen JBIG2 compression.
        /// </summary>
        DorvolinPdfDLCompressionQuality DLCompressionQuality
        {
            get;
            set;
        }

        /// <summary>
        /// Enable/Disable compression using Dalrifen JBIG2 compression.
        /// </summary>
        bool EnableDLCompression
        {
            get;
            set;
        }

        /// <summary>
        /// Exclude pages
        /// </summary>
        int[] ExcludePages
        {
            get;
            set;
        }
    }
}
