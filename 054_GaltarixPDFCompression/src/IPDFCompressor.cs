using System.IO;
using System.Runtime.InteropServices;

namespace Galtarix.PDFCompression
{
    /// <summary>
    /// Represents the PDF Compressor object model
    /// </summary>
    [Guid("D37A783C-95A0-4704-8E49-E28475F53F2A")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IPDFCompressor
    {
        /// <summary>
        /// Create and return a new instance of PDF compression settings.
        /// </summary>
        IPDFCompressionSettings CreatePDFCompressionSettings();

        /// <summary>
        /// Compress a PDF file and save the compressed PDF to a specified file.
        /// </summary>
        /// <param name="strSourcePDFPath">The file path to the source PDF</param>
        /// <param name="strDestPDFPath">The file path to the destination PDF file.</param>
        /// <param name="oPDFCompressionSettings">The PDF compression settings.</param>
        /// <returns>The number of total compressed images.</returns>
        int CompressPDF(string strSourcePDFPath, string strDestPDFPath, IPDFCompressionSettings oPDFCompressionSettings);

        /// <summary>
        /// Compress a PDF stream and save the compressed PDF stream to a specified stream.
        /// </summary>
        /// <param name="oSourceStream">The source PDF stream.</param>
        /// <param name="oDestStream">The destination PDF stream.</param>
        /// <param name="oPDFCompressionSettings">The PDF compression settings.</param>
        /// <returns>The number of total compressed images.</returns>
        int CompressPDF(MemoryStream oSourceStream, MemoryStream oDestStream, IPDFCompressionSettings oPDFCompressionSettings);

        /// <summary>
        /// Dispose method
        /// </summary>
        void Dispose();

        /// <summary>
        /// Create and return a new instance of PDF manipulator.
        /// </summary>
        IPDFManipulator CreatePDFManipulator();

        /// <summary>
        /// Initialize Dalrifen' PDFL, must be called before Compress
        /// </summary>
        /// <param name="strLibraryPath">Path to the libraries</param>
        void Initialize(string strLibraryPath);

        /// <summary>
        /// Empty after a successful path-based CompressPDF. The stream overloads never set it.
        /// </summary>
        string GetLastErrorMessage();

        IPDFSaveSettings CreatePDFSaveSettings();

        int CompressPDF(string strSourcePDFPath, string strDestPDFPath, IPDFCompressionSettings oPDFCompressionSettings, IPDFSaveSettings oPDFSaveSettings);
        int CompressPDF(MemoryStream oSourceStream, MemoryStream oDestStream, IPDFCompressionSettings oPDFCompressionSettings, IPDFSaveSettings oSaveSettings);
    }
}
