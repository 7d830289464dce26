using Dalrifen.PDFL;
using System.Runtime.InteropServices;

namespace Galtarix.PDFCompression
{
    /// <summary>
    /// Interface to manipulate pdf transformation.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("49DB95D5-3797-41D9-8F7C-E7083CC65776")]
    [ComVisible(true)]
    public interface IPDFManipulator
    {
        /// <summary>
        /// Open PDF file and load the PDF document.
        /// </summary>
        /// <param name="strPDFPath">Path of the PDF file to be loaded</param>
        /// <returns>True if the operation succeeds. False otherwise</returns>
        bool OpenPDF(string strPDFPath);

        /// <summary>
        /// Close the PDF document.
        /// </summary>
        void ClosePDF();

        /// <summary>
        /// Save the PDF document into open file path.
        /// </summary>
        void Save();

        /// <summary>
        /// Save PDF document to a different file.
        /// </summary>
        /// <param name="strPDFPath">Save the PDF document in a specified file. </param>
        void SaveTo(string strPDFPath);

        /// <summary>
        /// Generate a composite image of the current page.
        /// </summary>
        /// <param name="strOutputPath">
        /// The path to the file where a composite image is written.
        /// </param>
        /// <param name="bBitmapPagesOnly">Specify whether to only create black and white bitmap instead of image composite.</param>
        /// <returns>
        /// The page index(zero based) where the composite image is actually dumped.
        /// Otherwise, returns -1 if the all composite image has been dumped.
        /// </returns>
        int GetNextCompositeImage(string strOutputPath, bool bBitmapPagesOnly);

        /// <summary>
        /// Replace the pages with the pages read from the specified PDF file.
        /// </summary>
        /// <param name="oPageIndices"> The page indices(zero based) where the pages are replaced.</param>
        /// <param name="strPdfFilePath">The file path to the PDF file from which the pages are copied.</param>
        /// <returns> return the number of page replaced</returns>
        int ReplacePages(int[] oPageIndices, string strPdfFilePath);

        /// <summary>
        /// Insert the pages from the specified PDF file into this PDF document.
        /// </summary>
        /// <param name="nInsertAfterPageIndex">
        /// The page index(zero based) where the pages are inserted after.
        /// </param>
        /// <param name="strPdfFilePath">The file path to PDF file where the page(s) come from</param>
        /// <param name="nStartPageIndex">The index(zero based) of the first page in the specified PDF document to be inserted</param>
        /// <param name="nNumPages">The number of pages to be inserted.</param>
        /// <returns>
        /// Returns the number of pages inserted if the operation succeeds.
        /// </returns>
        int InsertPages(int nInsertAfterPageIndex, string strPdfFilePath, int nStartPageIndex, int nNumPages);

        /// <summary>
        /// Remove the pages.
        /// </summary>
        /// <param name="nStartPageIndex">
        /// The index(zero based) of the first page to remove.
        /// </param>
        /// <param name="nNumPages">
        /// The number of pages to remove.
        /// </param>
        /// <returns>Returns the number of pages removed if the method succeeds.</returns>
        int RemovePages(int nStartPageIndex, int nNumPages);

        /// <summary>
        /// Copy the text elements from the current PDF document to a specified PDF file.
        /// </summary>
        /// <param name="oPageIndices">The zero-based page indices from which the text elements are copied.</param>
        /// <param name="strDestPdfFile">The file path to the destination PDF.</param>
        /// <param name="bTextUnderImage">specify whether to overlay text under image or on top of the image.</param>
        void CopyTextsToFile(int[] oPageIndices, string strDestPdfFile, bool bTextUnderImage);

        /// <summary>
        /// Perform SaveTo operation with extra configuration option.  
        /// </summary>
        /// <param name="strPDFPath">Save PDF document to a different file.</param>
        /// <param name="oPdfSaveSettings">Specify additional setting in saving the file.</param>
        void SaveTo2(string strPDFPath, IPDFSaveSettings oPdfSaveSettings);

        /// <summary>
        /// Add a new custom document info property into the current active PDF document.
        /// </summary>
        /// <param name="strKey">Key Value</param>
        /// <param name="strValue">Pair Value</param>
        void AddCustomProperty(string strKey, string strValue);

        /// <summary>
        /// Generate a composite image of the current page.
        /// </summary>
        /// <param name="strOutputPath">
        /// The path to the file where a composite image is written.
        /// </param>
        /// <param name="bBitmapPagesOnly">Specify whether to only create black and white bitmap instead of image composite.</param>
        /// <param name="nDpiRes">The resolution used scanning images</param>
        /// <returns>
        /// The page index(zero based) where the composite image is actually dumped.
        /// Otherwise, returns -1 if the all composite image has been dumped.
        /// </returns>
        int GetNextCompositeImage2(string strOutputPath, bool bBitmapPagesOnly, int nDpiRes);

        /// <summary>
        /// Check and fix PDFUA
        /// </summary>
        int CheckAndFixPDFUA();

        int PageCount { get; }

        bool IsPDFA { get; }
        int PDFAPart { get; }
        char PDFAConformance { get; }

        /// <summary>
        /// 0 means none, 1 means PDF/UA-1 and 2 means PDF/UA-2.
        /// </summary>
        int PDFUAId { get; }
    };
}
