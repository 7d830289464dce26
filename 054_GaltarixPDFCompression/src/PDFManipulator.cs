namespace Galtarix.PDFCompression
{
    /// <summary>
    /// Holds at most one open document. The page cursor is reset to 0 on open and close.
    /// </summary>
    internal class PDFManipulator : IPDFManipulator
    {
        // PDFManipulator -> IPDFManipulator
        /// <summary>
        /// Open PDF file and load the PDF document.
        /// </summary>
        /// <param name="strPDFPath">The file path to the PDF file</param>
        /// <returns>True if the operation succeeds. False otherwise</returns>
        public bool OpenPDF(string strPDFPath)
        {
            if (!(m_oDLDocument is null))
            {
                ClosePDF();
            }

            // A constructor call never yields null, so this always returns true; open failure can
            // only show as an exception.
            m_oDLDocument = new DLDocument(strPDFPath);
            m_nCurrentPage = 0;
            return !(m_oDLDocument is null);
        }

        /// <summary>
        /// Close PDF document
        /// </summary>
        public void ClosePDF()
        {
            if (!(m_oDLDocument is null))
            {
                m_oDLDocument.Dispose();
                m_oDLDocument = null;
                m_nCurrentPage = 0;
            }
        }

        /// <summary>
        /// Save the PDF document.
        /// </summary>
        public void Save()
        {
            if (!(m_oDLDocument is null))
            {
                m_oDLDocument.Save();
            }
        }

        /// <summary>
        /// Save the PDF document in a specified file.
        /// </summary>
        /// <param name="strPDFPath"></param>
        public void SaveTo(string strPDFPath)
        {
            SaveTo2(strPDFPath, new PDFSaveSettings());
        }

        public void SaveTo2(string strPDFPath, IPDFSaveSettings oSaveSettings)
        {
            if (!(m_oDLDocument is null) && !string.IsNullOrEmpty(strPDFPath))
            {
                // Saves without converting every PDF/A conformance and without the PDF/UA fix.
                m_oDLDocument.Save(strPDFPath, oSaveSettings, false, false);
            }
        }

        /// <summary>
        /// Generate a composite image of the current page.
        /// </summary>
        /// <param name="strOutputPath">
        /// The path to the file where a composite image is written.
        /// </param>
        /// <param name="bBitmapPagesOnly">
        /// True if the output composite image is black-and-white only. FALSE otherwise.
        /// </param>
        /// <returns>
        /// The page index(zero based) where the composite image is dumped.
        /// Otherwise, returns -1 if the composite image is not actually dumped.
        /// </returns>
        public int GetNextCompositeImage(string strOutputPath, bool bBitmapPagesOnly)
        {
            int nRet = -1;
            if (!(m_oDLDocument is null))
            {
                // Each call moves past every page it tries, including pages that produced no
                // image. Once the cursor reaches the end, the method returns -1 until the PDF is
                // opened again.
                while (m_nCurrentPage < m_oDLDocument.PageCount && nRet < 0)
                {
                    if (m_oDLDocument.GenerateCompositeImage(m_nCurrentPage, null, null, strOutputPath, 7000, 600, bBitmapPagesOnly ? 1 : 2))
                    {
                        nRet = m_nCurrentPage;
                    }
                    m_nCurrentPage++;
                }
            }

            return nRet;
        }

        /// <summary>
        /// Replace the pages with the pages read from the specified PDF file.
        /// </summary>
        /// <param name="oPageIndices">
        /// The page indices(zero based) where the pages are replaced.
        /// </param>
        /// <param name="strPdfFilePath">
        /// The file path to the PDF file from which the pages are copied.
        /// </param>
        /// <returns>
        /// The number of pages replaced.
        /// </returns>
        public int ReplacePages(int[] oPageIndices, string strPdfFilePath)
        {
            int[] ret = null;
            if (!(m_oDLDocument is null))
            {
                ret = m_oDLDocument.ReplacePages(oPageIndices, strPdfFilePath);
            }

            // Returns 0 when no document is open or nothing was replaced.
            return (ret is not null) ? ret.Length : 0;
        }

        /// <summary>
        /// Insert the pages from the specified PDF file into this PDF document.
        /// </summary>
        /// <param name="nInsertAfterPageIndex">
        /// The page index(zero based) where the pages are inserted after.
        /// </param>
        /// <param name="strPdfFilePath"></param>
        /// <param name="nStartPageIndex"></param>
        /// <param name="nNumPages"></param>
        /// <returns>
        /// Returns the number of pages inserted if the operation succeeds.
        /// </returns>
        public int InsertPages(int nInsertAfterPageIndex, string strPdfFilePath, int nStartPageIndex, int nNumPages)
        {
            int nRet = 0;
            if (!(m_oDLDocument is null))
            {
                nRet = m_oDLDocument.InsertPages(nInsertAfterPageIndex, strPdfFilePath, nStartPageIndex, nNumPages);
            }

            return nRet;
        }

        /// <summary>
        /// Remove the pages.
        /// </summary>
        /// <param name="nStartPageIndex">
        /// The index(zero based) of the first page to remove.
        /// </param>
        /// <param name="nNumPages">
        /// The number of pages to remove.
        /// </param>
        /// <returns>
        /// Returns the number of pages removed if the method succeeds.
        /// </returns>
        public int RemovePages(int nStartPageIndex, int nNumPages)
        {
            int nRet = 0;
            if (!(m_oDLDocument is null))
            {
                nRet = m_oDLDocument.RemovePages(nStartPageIndex, nNumPages);
            }

            return nRet;
        }

        /// <summary>
        /// Copy the text elements from the current PDF document to a specified PDF file.
        /// </summary>
        /// <param name="oPageIndices">
        /// The zero-based page indices from which the text elements are copied.
        /// </param>
        /// <param name="strPdfFilePath">
        /// The file path to the destination PDF.
        /// </param>
        public void CopyTextsToFile(int[] oPageIndices, string strPdfFilePath, bool bTextUnderImage)
        {
            if (!(m_oDLDocument is null))
            {
                // Paths are copied along with the texts.
                m_oDLDocument.CopyTextsToFile(oPageIndices, strPdfFilePath, true, bTextUnderImage);
            }
        }

        public void AddCustomProperty(string strKey, string strValue)
        {
            if (m_oDLDocument is not null)
            {
                m_oDLDocument.AddCustomProperty(strKey, strValue);
            }
        }

        /// <summary>
        /// Generate a composite image of the current page.
        /// </summary>
        /// <param name="strOutputPath">
        /// The path to the file where a composite image is written.
        /// </param>
        /// <param name="bBitmapPagesOnly">
        /// True if the output composite image is black-and-white only. FALSE otherwise.
        /// </param>
        /// <param name="nDpiRes">
        /// The resolution of the composite image.
        /// </param>
        /// <returns>
        /// The page index(zero based) where the composite image is dumped.
        /// Otherwise, returns -1 if the composite image is not actually dumped.
        /// </returns>
        public int GetNextCompositeImage2(string strOutputPath, bool bBitmapPagesOnly,int nDpiRes)
        {
            int nRet = -1;
            if (!(m_oDLDocument is null))
            {
                while (m_nCurrentPage < m_oDLDocument.PageCount && nRet < 0)
                {
                    if (m_oDLDocument.GenerateCompositeImage2(m_nCurrentPage, null, null, strOutputPath, 7000, nDpiRes, bBitmapPagesOnly ? 1 : 2))
                    {
                        nRet = m_nCurrentPage;
                    }
                    m_nCurrentPage++;
                }
            }

            return nRet;
        }

        public int CheckAndFixPDFUA() => m_oDLDocument is null ? 0 : m_oDLDocument.CheckAndFixPDFUA();

        public DLDocument Document => m_oDLDocument;

        public int PageCount => (m_oDLDocument is not null) ? m_oDLDocument.PageCount : 0;

        /// <summary>
        /// These properties read the document directly and throw when no PDF is open, unlike
        /// PageCount.
        /// </summary>
        public bool IsPDFA => Document.IsPDFA;

        public int PDFAPart => Document.PDFAPart;

        public char PDFAConformance => Document.PDFAConformance;

        /// <summary>
        /// PDFUA Identifier
        /// 0: No PDFUA
        /// 1: PDF/UA-1
        /// 2: PDF/UA-2
        /// </summary>
        public int PDFUAId => Document.PDFUAId;

        private DLDocument m_oDLDocument;
        private int m_nCurrentPage = 0;
    }
}
