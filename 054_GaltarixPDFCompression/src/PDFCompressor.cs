using Dalrifen.PDFL;
using Galtarix.Evrs;
using Galtarix.PDFCompression;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Path = System.IO.Path;

namespace Galtarix.PDFCompression
{
    /// <summary>
    /// Galtarix PDF Compressor
    /// </summary>
    [Guid("022D19E1-7B8E-4242-9C6D-D8C38C882399")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("Galtarix.PDFCompression")]
    [ComVisible(true)]
    public class PDFCompressor : IPDFCompressor
    {
        /// <summary>
        /// HRESULT that Marshal reports for a plain System.Exception; only this code triggers the
        /// non-PDF/A retry.
        /// </summary>
        private const int HRESULT_COR_E_EXCEPTION = unchecked((int)0x80131500);

        private Galtarix.Evrs.ImageCompressor m_oCompressor;
        private DLLibrary m_oDLLibrary = new DLLibrary();
        private string m_strLastErrorMsg = "";

        /// <summary>
        /// Each instance starts and licenses its own image compressor. The PDF library must still
        /// be set up through Initialize before any compression.
        /// </summary>
        public PDFCompressor()
        {
            // Initialize the compressor
            m_oCompressor = new Galtarix.Evrs.ImageCompressor();
            m_oCompressor.Init("<IMAGE_COMPRESSOR_LICENSE_KEY>");
        }

        public void Dispose()
        {
            m_oDLLibrary.Dispose();
        }

        //
        // Method:
        //  CreatePDFCompressionSettings
        //
        // Purpose:
        // Create and return a new instance of PDF compression settings.
        //
        // Parameters:     None
        //
        // Return:
        //  An instance of PDFCompressionSettings.
        //
        public IPDFCompressionSettings CreatePDFCompressionSettings()
        {
            return new PDFCompressionSettings();
        }

        public IPDFSaveSettings CreatePDFSaveSettings()
        {
            return new PDFSaveSettings();
        }

        //
        // Method:
        //  Initialize
        //
        // Purpose:
        // Initialize the compressor for a specified data source.
        //
        // Parameters:
        //  strLibraryPath  (in) - the path to the library folder.
        //
        // Return:  None
        //
        public void Initialize(string strLibraryPath)
        {
            m_oDLLibrary.Initialize(strLibraryPath);
        }

        //
        // Method:
        //  GetLastErrorMessage
        //
        // Purpose:
        // Return the last error message.
        //
        // Parameters:  None
        //
        // Return:
        //  The last error message.
        //
        public string GetLastErrorMessage()
        {
            return m_strLastErrorMsg;
        }

        //
        // Method:
        //  CompressPDF
        //
        // Purpose:
        // Compress a PDF file and save the compressed PDF to a specified file.
        //
        // Parameters:
        //  strSourcePDFPath(in)                - the file path to the source PDF.
        //  strDestPDFPath(in)                  - The file path to the destination PDF.
        //  oPDFCompressionSettings(in)         - The PDF compression settings.
        //
        // Return:
        //  The number of compressed pages.
        public int CompressPDF(string strSourcePDFPath, string strDestPDFPath, IPDFCompressionSettings oPDFCompressionSettings)
        {
            return CompressPDF(strSourcePDFPath, strDestPDFPath, oPDFCompressionSettings, new PDFSaveSettings());
        }

        //
        // Method:
        //  CompressPDF - overloaded
        //
        // Purpose:
        // Compress a PDF file and save the compressed PDF to a specified file.
        //
        // Parameters:
        //  strSourcePDFPath(in)                - the file path to the source PDF.
        //  strDestPDFPath(in)                  - The file path to the destination PDF.
        //  oPDFCompressionSettings(in)         - The PDF compression settings.
        //  tPDFSaveSettings(in)                - The save settings for the PDF.
        //
        // Return:
        //  The number of compressed pages.
        public int CompressPDF(string strSourcePDFPath, string strDestPDFPath, IPDFCompressionSettings oPDFCompressionSettings, IPDFSaveSettings oPDFSaveSettings)
        {
            int nRet = 0;
            try
            {
                m_strLastErrorMsg = "";
                using var oDLSourceDoc = new DLDocument(strSourcePDFPath);
                try
                {
                    // Try the compression with the PDF/A conforming setting.
                    nRet = CompressPDFInternal(oDLSourceDoc, strSourcePDFPath, strDestPDFPath, oPDFCompressionSettings, oPDFSaveSettings, bUsePDFASetting: true);
                }
                catch (Exception e)
                {
                    int nError = Marshal.GetHRForException(e);

                    // Retry PDF/A document error happened. (Due to portrait vs landscape mode problem)
                    if (nError == HRESULT_COR_E_EXCEPTION && oDLSourceDoc.IsPDFA)
                    {
                        nRet = CompressPDFInternal(oDLSourceDoc, strSourcePDFPath, strDestPDFPath, oPDFCompressionSettings, oPDFSaveSettings, bUsePDFASetting: false);
                    }
                    else
                    {
                        throw;
                    }
                }

                if (nRet > 0)
                {
                    FileInfo oOriginal = new FileInfo(strSourcePDFPath);
                    FileInfo oCompressed = new FileInfo(strDestPDFPath);
                    // The output file is kept even when the count comes back as 0.
                    nRet = (oCompressed.Length >= oOriginal.Length) ? 0 : nRet;
                }
            }
            catch (Exception e)
            {
                m_strLastErrorMsg = e.Message;
                throw e;
            }

            return nRet;
        }

        /// <summary>
        /// Works on a copy of the source placed in the source folder, so that folder must be
        /// writable. The copy is deleted whether or not the work succeeds.
        /// </summary>
        private int CompressPDFInternal(DLDocument oDLSourceDoc, string strSourcePDFPath, string strDestPDFPath, IPDFCompressionSettings oPDFCompressionSettings, IPDFSaveSettings oPDFSaveSettings, bool bUsePDFASetting)
        {
            string strTempPath = "";
            int nRet = 0;

            try
            {
                // Generate a random file name in the same directory as the source PDF file.
                string strGUID = System.Guid.NewGuid().ToString("N") + ".pdf";
                strTempPath = Path.Combine(Path.GetDirectoryName(strSourcePDFPath), strGUID);
                File.Copy(strSourcePDFPath, strTempPath, true);

                using var oDLDestDoc = new DLDocument(strTempPath);
                if (oDLSourceDoc.IsOpened && oDLDestDoc.IsOpened)
                {
                    // The EVRS page pass is skipped when Dalrifen compression is on; the copy is
                    // then compressed as a whole in CompressTo.
                    if (!oPDFCompressionSettings.EnableDLCompression)
                    {
                        nRet = CompressPDFWithEVRS(oDLSourceDoc, oDLDestDoc, oPDFCompressionSettings, strSourcePDFPath, oPDFSaveSettings, bUsePDFASetting);
                    }

                    // compress monochrome images by DL
                    if (oPDFCompressionSettings.EnableDLCompression || oPDFCompressionSettings.EnableDalrifenJbig2)
                    {
                        oDLDestDoc.CompressTo(strDestPDFPath, oPDFCompressionSettings.EnableDLCompression, oPDFCompressionSettings.DLCompressionQuality);
                    }
                    else
                    {
                        // The last argument tells Save whether any page was replaced.
                        oDLDestDoc.Save(strDestPDFPath, oPDFSaveSettings, bUsePDFASetting, nRet > 0);
                    }
                }
            }
            finally
            {
                if (!string.IsNullOrEmpty(strTempPath) && File.Exists(strTempPath))
                {
                    File.Delete(strTempPath);
                }
            }

            return nRet;
        }

        //
        // Method:
        //  CompressPDF
        //
        // Purpose:
        // Compress a PDF stream and save the compressed PDF stream to a specified stream.
        //
        // Parameters:
        //  oSourceStream (in)              - The source PDF stream.
        //  oDestStream (out)               - The destination PDF stream.
        //  oPDFCompressionSettings(in)     - The PDF compression settings.
        //
        // Return:
        //  The number of compressed pages.
        public int CompressPDF(MemoryStream oSourceStream, MemoryStream oDestStream, IPDFCompressionSettings oPDFCompressionSettings)
        {
            return CompressPDF(oSourceStream, oDestStream, oPDFCompressionSettings, new PDFSaveSettings());
        }

        //
        // Method:
        //  CompressPDF
        //
        // Purpose:
        // Compress a PDF stream and save the compressed PDF stream to a specified stream.
        //
        // Parameters:
        //  oSourceStream (in)              - The source PDF stream.
        //  oDestStream (out)               - The destination PDF stream.
        //  oPDFCompressionSettings(in)     - The PDF compression settings.
        //  oSaveSettings(in)               - The PDF save settings.
        //
        // Return:
        //  The number of compressed pages.
        public int CompressPDF(MemoryStream oSourceStream, MemoryStream oDestStream, IPDFCompressionSettings oPDFCompressionSettings, IPDFSaveSettings oSaveSettings)
        {
            int nRet = 0;

            using var oDLSourceDoc = new DLDocument(oSourceStream);
            using var oDLDestDoc = new DLDocument(oDestStream);
            if (oDLSourceDoc.IsOpened && oDLDestDoc.IsOpened)
            {
                m_ulNumCompressedDocs++;
                try
                {
                    nRet = CompressPDFWithEVRS(oDLSourceDoc, oDLDestDoc, oPDFCompressionSettings, m_ulNumCompressedDocs.ToString(), oSaveSettings, bUsePDFASetting: true);
                }
                catch (Exception e)
                {
                    int nError = Marshal.GetHRForException(e);

                    // Retry PDF/A document error happened. (Due to portrait vs landscape mode problem)
                    if (nError == HRESULT_COR_E_EXCEPTION && oDLSourceDoc.IsPDFA)
                    {
                        nRet = CompressPDFWithEVRS(oDLSourceDoc, oDLDestDoc, oPDFCompressionSettings, m_ulNumCompressedDocs.ToString(), oSaveSettings, bUsePDFASetting: false);
                    }
                    else
                    {
                        throw;
                    }
                }

                // Saved only when both documents opened; otherwise the size check below compares
                // the untouched streams.
                oDLDestDoc.Save(oDestStream);
            }

            if (nRet > 0)
            {
                nRet = (oDestStream.Length >= oSourceStream.Length) ? 0 : nRet;
            }

            return nRet;
        }

        //
        // Method:
        //  CreatePDFManipulator
        //
        // Purpose:
        // Create and return a new instance of PDF manipulator.
        //
        // Parameters:     None
        //
        // Return:
        //  An instance of PDFManipulator.
        //
        public IPDFManipulator CreatePDFManipulator()
        {
            return new PDFManipulator();
        }

        /// <summary>
        /// Page numbers are zero-based and are matched against ExcludePages. This method turns the
        /// save flags off on the caller's settings object when the intermediate folder is missing
        /// or empty.
        /// </summary>
        private int CompressPDFWithEVRS(DLDocument oSourcePDF, DLDocument oDestPDF, IPDFCompressionSettings oPDFCompressionSettings, string strSeedPath, IPDFSaveSettings oSaveSettings, bool bUsePDFASetting)
        {
            int nRet = 0;
            string outputFolder = oPDFCompressionSettings.IntermediateDataFolderPath;
            if (string.IsNullOrEmpty(outputFolder) || !Directory.Exists(outputFolder))
            {
                oPDFCompressionSettings.SaveOriginalPages = false;
                oPDFCompressionSettings.SaveCompositeImages = false;
                oPDFCompressionSettings.SaveCompressedPages = false;
            }

            List<int> lstExPage = oPDFCompressionSettings.ExcludePages.ToList();
            for (int i = 0; i < oSourcePDF.PageCount; i++)
            {
                if (lstExPage.Contains(i))
                {
                    continue;
                }

                using var oMemStrm = new MemoryStream();

                string strOriginalTmpPath = "";
                string strTirffTmpPath = "";
                string outputTmpPath = "";
                if (oPDFCompressionSettings.SaveOriginalPages || oPDFCompressionSettings.SaveCompositeImages || oPDFCompressionSettings.SaveCompressedPages)
                {
                    // Prepare the temp paths
                    string strTempPath = GenerateTempPath(strSeedPath, i, outputFolder);

                    // Save the original page PDF
                    if (oPDFCompressionSettings.SaveOriginalPages)
                    {
                        strOriginalTmpPath = strTempPath + "_original.pdf";
                    }

                    // Save the intermediate bitmap
                    if (oPDFCompressionSettings.SaveCompositeImages)
                    {
                        strTirffTmpPath = strTempPath + ".bmp";
                    }

                    if (oPDFCompressionSettings.SaveCompressedPages)
                    {
                        outputTmpPath = strTempPath + "_compressed.pdf";
                    }
                }

                // The last argument is a mode value; the manipulator passes 1 for bitmap-only and
                // 2 otherwise.
                if (oSourcePDF.GenerateCompositeImage(i, oMemStrm, strOriginalTmpPath, strTirffTmpPath, oPDFCompressionSettings.MaxCompositeImageSize, oPDFCompressionSettings.MaxDPI, 3))
                {
                    ((PDFCompressionSettings)oPDFCompressionSettings).PdfA = bUsePDFASetting && oSourcePDF.IsPDFA;
                    // GetBuffer returns the whole internal buffer, which can be longer than the
                    // data written to it.
                    byte[] oCompressedPDFBytes = m_oCompressor.ConvertImageStreamToCompressedPdfStream(oMemStrm.GetBuffer(), ((PDFCompressionSettings)oPDFCompressionSettings).EvrsCompressionSetting);

                    using var oCompressedPDFStream = new MemoryStream(oCompressedPDFBytes);
                    if (!string.IsNullOrEmpty(outputTmpPath))
                    {
                        // Save the compressed PDF
                        using var oCompressedPDFFile = new DLDocument(oCompressedPDFStream);

                        if (File.Exists(outputTmpPath))
                        {
                            File.Delete(outputTmpPath);
                        }
                        oCompressedPDFFile.Save(outputTmpPath, oSaveSettings, bUsePDFASetting, false);
                    }

                    // Replace the images within the destination PDF.
                    if (oDestPDF.ReplaceImages(i, oCompressedPDFStream, oPDFCompressionSettings.TextUnderImage))
                    {
                        nRet++;
                    }
                }
            }

            // Copy the settings from the source PDF to the dest PDF.
            oDestPDF.CopySettings(oSourcePDF);

            return nRet;
        }

        /// <summary>
        /// Returns an empty string when the folder does not exist. The name has one-second
        /// resolution, so two runs in the same second on the same seed and page produce the same
        /// path; the caller deletes any old compressed file first.
        /// </summary>
        private string GenerateTempPath(string strSeedPath, int nPage, string strOutputFolder)
        {
            string strTempPath = "";
            if (Directory.Exists(strOutputFolder))
            {
                string strFileName = Path.GetFileNameWithoutExtension(strSeedPath) + "_page" + nPage + "_" + DateTime.Now.ToString("yyyyMMdd-HHmmss");
                strTempPath = Path.Combine(strOutputFolder, strFileName);
            }

            return strTempPath;
        }

        private static ulong m_ulNumCompressedDocs;
    }
}
