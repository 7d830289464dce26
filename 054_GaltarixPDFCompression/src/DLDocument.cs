/*
 * Wraps a Dalrifen.PDFL Document, opened from a file path or a memory stream, and exposes the
 * page, compression and standards operations the compression pipeline runs on it. Initialize reads
 * the PDF/A part and conformance and the PDF/UA part from the XMP metadata once, at open. Those
 * cached fields then steer GenerateConvertType, the Save overloads, CompressTo and the PDF/UA and
 * PDF/A-4f fix-ups. The composite image methods strip chosen element kinds from a page and render
 * it to a BMP, while ReplaceImages, CopyTextsToFile, InsertPages, ReplacePages and RemovePages
 * rewrite pages in place. Recursive walkers descend through Container, Group and Form contents to
 * find, measure, strip or copy elements. Every save takes its flags from GenerateSaveFlags, which
 * linearizes when the opened document or the last inserted one was linearized.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Dalrifen.PDFL;
using Path = Dalrifen.PDFL.Path;
using Image = Dalrifen.PDFL.Image;
using Group = Dalrifen.PDFL.Group;

namespace Galtarix.PDFCompression
{
    /// <summary>
    /// We use Dalrifen for compression, composite images and PDF/A conversion.
    /// Hence, this class handles it.
    /// </summary>
    internal class DLDocument : IDisposable
    {
        /// <summary>
        /// The open library document. It is null when either constructor failed, which makes
        /// IsOpened false and turns most public operations into no-ops.
        /// </summary>
        protected Document m_oDocument;

        /// <summary>
        /// True when the XMP text names conformance A, B or U, or when the namespace lookup in
        /// Initialize finds a part above zero.
        /// </summary>
        private bool m_bIsPDFA;
        /// <summary>
        /// Set by the B-conformance text match in Initialize, or by CopySettings. Save needs it
        /// together with part 1 before it converts because of the PDFAConversion setting.
        /// </summary>
        private bool m_bIsPDFAConformanceB;
        /// <summary>
        /// Conformance letter: 'U', 'B' or 'A' from a literal text match, otherwise the first
        /// character of the pdfaid:conformance property. It stays '\0' when neither is found.
        /// </summary>
        private char m_chConformance;
        /// <summary>
        /// The pdfaid:part number. It stays 0 when the part is absent or does not parse as an
        /// integer.
        /// </summary>
        private int m_nPart;
        /// <summary>
        /// Page count captured at open. InsertPages, ReplacePages and RemovePages do not refresh
        /// it, yet the composite, ReplaceImages and artifact passes use it as their page bound.
        /// </summary>
        private int m_nPageCount;
        /// <summary>
        /// Byte length of the opened input. CompressTo compares it against 4 MiB to decide on
        /// full-image uncompression.
        /// </summary>
        private long m_lOriginalLength;
        /// <summary>
        /// Linearization of the opened document; one of the two inputs to GenerateSaveFlags.
        /// </summary>
        private bool m_bIsLinearized;
        /// <summary>
        /// Linearization of the document most recently inserted by InsertPages. Each call
        /// overwrites it, and it is the other input to GenerateSaveFlags.
        /// </summary>
        private bool m_bInsertedLinearizedDocument;
        /// <summary>
        /// PDF/UA part read from XMP. A value of 0 makes CheckAndFixPDFUA do nothing.
        /// </summary>
        private int m_nPDFUAId;

        public DLDocument(string strPDFPath)
        {
            // Any exception from opening the document or from Initialize is swallowed and leaves
            // m_oDocument null, so callers must test IsOpened instead of catching.
            try
            {
                m_oDocument = new Document(strPDFPath);
                // The length is read only when the path names an existing file. Otherwise
                // m_lOriginalLength stays 0, which keeps CompressTo's large-file option off.
                if (File.Exists(strPDFPath))
                {
                    FileInfo fi = new FileInfo(strPDFPath);
                    m_lOriginalLength = fi.Length;
                }
                // Initialize must run after the document is open, because it reads XMP, the page
                // count and linearization from m_oDocument.
                Initialize();
            }
            catch
            {
                m_oDocument = null;
            }
        }

        public DLDocument(MemoryStream oMemStream)
        {
            try
            {
                m_oDocument = new Document(oMemStream);
                // The whole stream length counts as the original size for the CompressTo
                // threshold.
                m_lOriginalLength = oMemStream.Length;
                Initialize();
            }
            catch
            {
                m_oDocument = null;
            }
        }

        public void Dispose()
        {
            // Close then Dispose. Exceptions from either are ignored, so Dispose itself does not
            // throw.
            if (m_oDocument != null)
            {
                try
                {
                    m_oDocument.Close();
                    m_oDocument.Dispose();
                }
                catch
                {
                }
            }
        }

        #region IsOpened returns true if the PDF document has been opened
        /// <summary>
        /// Returns true if the PDF document has been opened
        /// </summary>
        public bool IsOpened
        {
            get
            {
                return m_oDocument != null;
            }
        }
        #endregion

        #region IsPDFA returns true if the PDF file has any type of PDF/A conformance
        /// <summary>
        /// Returns true if the PDF file has any type of PDF/A conformance
        /// </summary>
        public bool IsPDFA
        {
            get
            {
                return m_bIsPDFA;
            }
            set
            {
                // Setting this replaces the value read from XMP and changes which branches Save,
                // CompressTo, GenerateConvertType and AddCustomProperty take.
                m_bIsPDFA = value;
            }
        }
        #endregion

        #region Get page count
        /// <summary>
        /// Get page count
        /// </summary>
        public int PageCount
        {
            get
            {
                return m_nPageCount;
            }
            set
            {
                // A value set here becomes the bound for the composite methods, ReplaceImages and
                // the artifact pass, in place of the count read at open.
                m_nPageCount = value;
            }
        }
        #endregion

        #region PDF/A part
        /// <summary>
        /// Get PDF/A part
        /// </summary>
        public int PDFAPart
        {
            get
            {
                return m_nPart;
            }
            set
            {
                // Feeds GenerateConvertType, the codec choice in CompressTo and the PDF/A-4 branch
                // of AddCustomProperty.
                m_nPart = value;
            }
        }
        #endregion

        #region PDF/A conformance
        /// <summary>
        /// Get PDF/A conformance
        /// </summary>
        public char PDFAConformance
        {
            get
            {
                return m_chConformance;
            }
            set
            {
                // Feeds GenerateConvertType and CheckAndFixPDFA4f.
                m_chConformance = value;
            }
        }
        #endregion

        #region Mixed Content.
        /// <summary>
        /// Generate the composite image for the page.
        /// The composite image contains all non-text elements.
        /// </summary>
        /// <param name="nPage">Page index</param>
        /// <param name="outStream">Stream output.</param>
        /// <param name="strOriginalPagePath">Path of the page file: used for scanned image page classification.</param>
        /// <param name="strCompositeImagePath">Path of the composite image.</param>
        /// <param name="nMaxBitmapSize">Max Bitmap size in horizontal or vertical direction.</param>
        /// <param name="nMaxDPI">Composite image maximum DPI.</param>
        /// <param name="nBitmapPagesOnly">
        /// 0 => include text + image but remove non-image objects into the composite image,
        /// 1 => include text + image,
        /// 2 => if page has image, then include text + image but remove non-image objects;
        /// </param>
        /// <returns>true if successful; false otherwise.</returns>
        public bool GenerateCompositeImage(int nPage, Stream outStream, string strOriginalPagePath, string strCompositeImagePath, int nMaxBitmapSize, int nMaxDPI, int nBitmapPagesOnly)
        {
            // Any failure inside, from page access, rendering or saving, is caught below and only
            // shows up as a false return.
            bool bSuccess = false;
            try
            {
                // The page index is checked against the cached page count, not against the
                // document's current NumPages.
                if (IsOpened && nPage >= 0 && nPage < m_nPageCount)
                {
                    using (Page oPage = m_oDocument.GetPage(nPage))
                    {
                        using (Content content = oPage.Content)
                        {
                            // The single-page copy is saved before any element is removed below,
                            // so strOriginalPagePath receives the page as it was. An empty path
                            // skips the copy.
                            if (!string.IsNullOrEmpty(strOriginalPagePath))
                            {
                                using (Document oDoc = new Document())
                                {
                                    oDoc.InsertPages(-1, m_oDocument, nPage, 1, PageInsertFlags.All);
                                    oDoc.MinorVersion = m_oDocument.MinorVersion;
                                    oDoc.Save(SaveFlags.Full, strOriginalPagePath);
                                    oDoc.Close();
                                }
                            }

                            // Modes traced from the code. Mode 1 renders only pages with no
                            // non-blank text and leaves their content as is. Mode 2 renders only
                            // pages holding an image, after removing paths and every leaf element
                            // other than images. Any other value renders every page after that
                            // same removal, but keeps paths.
                            bool bIsPageOK = true;
                            if (nBitmapPagesOnly == 1)
                            {
                                bIsPageOK = !HasTextElement(content);
                            }
                            else if (nBitmapPagesOnly == 2)
                            {
                                bIsPageOK = HasImageElement(content);
                                if (bIsPageOK)
                                {
                                    RemoveNonImageObjects(content, true);
                                    // UpdateContent writes the stripped content into the open
                                    // document's page, so a later Save of this instance persists
                                    // the removal.
                                    oPage.UpdateContent();
                                }
                            }
                            else
                            {
                                RemoveNonImageObjects(content, false);
                                oPage.UpdateContent();
                            }

                            if (bIsPageOK)
                            {
                                // Both flags start true and GetImageParams only ever clears them.
                                // A page with no images or paths therefore keeps a 0,0 dpi, is not
                                // rendered, and returns false.
                                bool bIsGray = true;
                                bool bIsBitonal = true;
                                Tuple<int, int> maxDpi = new Tuple<int, int>(0, 0);
                                GetImageParams(content, ref maxDpi, ref bIsGray, ref bIsBitonal);

                                // Ensure that the maxDPI not going to exceed the required maxDPI
                                if (maxDpi.Item1 > nMaxDPI)
                                {
                                    maxDpi = new Tuple<int, int>(nMaxDPI, maxDpi.Item2);
                                }
                                if (maxDpi.Item2 > nMaxDPI)
                                {
                                    maxDpi = new Tuple<int, int>(maxDpi.Item1, nMaxDPI);
                                }

                                // The crop box is measured in points, 72 per inch, so pixels =
                                // points / 72 * dpi. A 612 x 792 point page at 300 dpi gives 2550
                                // x 3300.
                                int nCompositeWidth = (int)((oPage.CropBox.Width / 72.0) * maxDpi.Item1);
                                int nCompositeHeight = (int)((oPage.CropBox.Height / 72.0) * maxDpi.Item2);
                                // Both axes are divided by the larger overshoot, which keeps the
                                // aspect ratio. With nMaxBitmapSize 3000 the ratios are 0.85 and
                                // 1.1, and 300 / 1.1 truncates to 272 dpi on each axis.
                                if (nCompositeWidth > nMaxBitmapSize || nCompositeHeight > nMaxBitmapSize)
                                {
                                    float fWidthRatio = ((float)nCompositeWidth) / nMaxBitmapSize;
                                    float fHeightRatio = ((float)nCompositeHeight) / nMaxBitmapSize;
                                    float fMaxRatio = Math.Max(fWidthRatio, fHeightRatio);
                                    maxDpi = new Tuple<int, int>((int)(maxDpi.Item1 / fMaxRatio), (int)(maxDpi.Item2 / fMaxRatio));
                                }

                                using (PageImageParams pageImageParams = new PageImageParams())
                                {
                                    pageImageParams.HorizontalResolution = maxDpi.Item1;
                                    pageImageParams.VerticalResolution = maxDpi.Item2;

                                    // Gray rendering is requested when either flag survives.
                                    // Bitonal pages are rendered in gray first and reduced to one
                                    // bit below.
                                    if (bIsGray || bIsBitonal)
                                    {
                                        pageImageParams.ImageColorSpace = ColorSpace.DeviceGray;
                                    }

                                    // A page without images or paths, or a scale-down that
                                    // truncates to 0, yields a zero axis. Such a page is skipped
                                    // and the method returns false.
                                    if (maxDpi.Item1 > 0 && maxDpi.Item2 > 0)
                                    {
                                        using (Bitmap oBmp = oPage.GetBitmap(oPage.CropBox, pageImageParams))
                                        {
                                            if (bIsBitonal)
                                            {
                                                Rectangle oRect = new Rectangle(0, 0, oBmp.Width, oBmp.Height);
                                                // Cloning the full rectangle into Format1bppIndexed
                                                // turns the gray render into a 1-bit bitmap before
                                                // it is written as BMP.
                                                using (Bitmap oNewBmp = oBmp.Clone(oRect, PixelFormat.Format1bppIndexed))
                                                {
                                                    oNewBmp.SetResolution(oNewBmp.HorizontalResolution, oNewBmp.VerticalResolution);
                                                    bSuccess = SaveBitmap(outStream, strCompositeImagePath, oNewBmp);
                                                }
                                            }
                                            else
                                            {
                                                bSuccess = SaveBitmap(outStream, strCompositeImagePath, oBmp);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            return bSuccess;
        }

        /// <summary>
        /// Generate the composite image for the page.
        /// The composite image contains all non-text elements.
        /// </summary>
        /// <param name="nPage">Page index</param>
        /// <param name="outStream">Stream output.</param>
        /// <param name="strOriginalPagePath">Path of the page file: used for scanned image page classification</param>
        /// <param name="strCompositeImagePath">Path of the composite image.</param>
        /// <param name="nMaxBitmapSize">Max Bitmap size in horizontal or vertical direction</param>
        /// <param name="nDpiRes">Composite image maximum DPI</param>
        /// <param name="nBitmapPagesOnly">
        /// 0 => include text + image but remove non-image objects into the composite image,
        /// 1 => include text + image,
        /// 2 => if page has image, then include text + image but remove non-image objects;
        /// </param>
        /// <returns>true if successful; false otherwise</returns>
        public bool GenerateCompositeImage2(int nPage, Stream outStream, string strOriginalPagePath, string strCompositeImagePath, int nMaxBitmapSize, int nDpiRes, int nBitmapPagesOnly)
        {
            // Follows the same flow as GenerateCompositeImage, except that the render resolution
            // is the fixed nDpiRes on both axes rather than the highest image resolution found on
            // the page.
            bool bSuccess = false;
            try
            {
                if (IsOpened && nPage >= 0 && nPage < m_nPageCount)
                {
                    using (Page oPage = m_oDocument.GetPage(nPage))
                    {
                        using (Content content = oPage.Content)
                        {
                            if (!string.IsNullOrEmpty(strOriginalPagePath))
                            {
                                using (Document oDoc = new Document())
                                {
                                    oDoc.InsertPages(-1, m_oDocument, nPage, 1, PageInsertFlags.All);
                                    oDoc.MinorVersion = m_oDocument.MinorVersion;
                                    oDoc.Save(SaveFlags.Full, strOriginalPagePath);
                                    oDoc.Close();
                                }
                            }

                            bool bIsPageOK = true;
                            if (nBitmapPagesOnly == 1)
                            {
                                bIsPageOK = !HasTextElement(content);
                            }
                            else if (nBitmapPagesOnly == 2)
                            {
                                bIsPageOK = HasImageElement(content);
                                if (bIsPageOK)
                                {
                                    RemoveNonImageObjects(content, true);
                                    oPage.UpdateContent();
                                }
                            }
                            else
                            {
                                RemoveNonImageObjects(content, false);
                                oPage.UpdateContent();
                            }

                            if (bIsPageOK)
                            {
                                bool bIsGray = true;
                                bool bIsBitonal = true;
                                int maxDpi = nDpiRes;
                                Tuple<int, int> DpiFromModule = new Tuple<int, int>(0, 0);
                                // Only the gray and bitonal flags from GetImageParams feed the
                                // rendering below.
                                GetImageParams(content, ref DpiFromModule, ref bIsGray, ref bIsBitonal);
                                // For example, a 612 x 792 point page at nDpiRes 200 gives 1700 x
                                // 2200 pixels.
                                int nCompositeWidth = (int)((oPage.CropBox.Width / 72.0) * nDpiRes);
                                int nCompositeHeight = (int)((oPage.CropBox.Height / 72.0) * nDpiRes);
                                // With nMaxBitmapSize 2000 that page overshoots by 0.85 and 1.1,
                                // so both axes are rendered at 200 / 1.1, truncated to 181 dpi.
                                if (nCompositeWidth > nMaxBitmapSize || nCompositeHeight > nMaxBitmapSize)
                                {
                                    float fWidthRatio = ((float)nCompositeWidth) / nMaxBitmapSize;
                                    float fHeightRatio = ((float)nCompositeHeight) / nMaxBitmapSize;
                                    float fMaxRatio = Math.Max(fWidthRatio, fHeightRatio);
                                    maxDpi = (int)(nDpiRes / fMaxRatio);
                                }

                                using (PageImageParams pageImageParams = new PageImageParams())
                                {
                                    pageImageParams.HorizontalResolution = maxDpi;
                                    pageImageParams.VerticalResolution = maxDpi;

                                    if (bIsGray || bIsBitonal)
                                    {
                                        pageImageParams.ImageColorSpace = ColorSpace.DeviceGray;
                                    }

                                    // A non-positive nDpiRes, or a scale-down that truncates to 0,
                                    // skips rendering and returns false.
                                    if (maxDpi > 0)
                                    {
                                        using (Bitmap oBmp = oPage.GetBitmap(oPage.CropBox, pageImageParams))
                                        {
                                            if (bIsBitonal)
                                            {
                                                Rectangle oRect = new Rectangle(0, 0, oBmp.Width, oBmp.Height);
                                                using (Bitmap oNewBmp = oBmp.Clone(oRect, PixelFormat.Format1bppIndexed))
                                                {
                                                    oNewBmp.SetResolution(oNewBmp.HorizontalResolution, oNewBmp.VerticalResolution);
                                                    bSuccess = SaveBitmap(outStream, strCompositeImagePath, oNewBmp);
                                                }
                                            }
                                            else
                                            {
                                                bSuccess = SaveBitmap(outStream, strCompositeImagePath, oBmp);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            return bSuccess;
        }

        #region ReplaceImages
        /// <summary>
        /// Replace all images in the specified page.
        /// </summary>
        /// <param name="nPage">0-based page index.</param>
        /// <param name="sourcePDFStream">Source PDF as the image content.</param>
        /// <param name="bTextUnderImage">Replace images will be placed under the page text.</param>
        /// <returns>true if the images were replaced; false otherwise.</returns>
        public bool ReplaceImages(int nPage, Stream sourcePDFStream, bool bTextUnderImage)
        {
            // Unlike the composite methods, this method does not catch exceptions, so library
            // errors reach the caller.
            bool bSuccess = false;
            if (IsOpened && nPage >= 0 && nPage < m_nPageCount)
            {
                using (Page oPage = m_oDocument.GetPage(nPage))
                {
                    using (Content srcPageContent = oPage.Content)
                    {
                        // Each size is the summed stream length of all images at any nesting
                        // depth. The swap happens only when the replacement's images take fewer
                        // bytes, and otherwise the page is left untouched and false is returned.
                        int imgSize = ComputeImagesSize(srcPageContent);
                        using (Document einDoc = new Document(sourcePDFStream))
                        {
                            // Only the first page of sourcePDFStream serves as the replacement
                            // content.
                            using (Page eOutPage = einDoc.GetPage(0))
                            {
                                using (Content replaceImages = eOutPage.Content)
                                {
                                    int newSize = ComputeImagesSize(replaceImages);
                                    if (newSize < imgSize)
                                    {
                                        // With both flags true, RemoveObjects strips images and
                                        // paths at every nesting level, while text and other
                                        // elements stay.
                                        RemoveImages(srcPageContent, true);
                                        // CopyImages moves every top-level element of the
                                        // replacement page, whatever its type, not only images.
                                        CopyImages(replaceImages, srcPageContent, bTextUnderImage);
                                        oPage.UpdateContent();
                                        bSuccess = true;
                                    }
                                }
                            }
                            einDoc.Close();
                        }
                    }
                }
            }
            return bSuccess;
        }
        #endregion
        #endregion

        #region Additional Actions
        public void CopySettings(DLDocument oDLDocument)
        {
            // Copies the minor version and the PDF/A and B-conformance flags from the other
            // instance. Part, conformance letter, PDF/UA id and the linearization flags keep their
            // own values. Both instances must be open, because m_oDocument is used without a
            // check.
            m_oDocument.MinorVersion = oDLDocument.m_oDocument.MinorVersion;
            m_bIsPDFA = oDLDocument.IsPDFA;
            m_bIsPDFAConformanceB = oDLDocument.m_bIsPDFAConformanceB;
        }

        /// <summary>
        /// Save PDF document in the Open state.
        /// </summary>
        public void Save()
        {
            if (IsOpened)
            {
                // Saves in place, with the flags chosen by GenerateSaveFlags.
                m_oDocument.Save(GenerateSaveFlags());
            }
        }

        #region PDFA
        /// <summary>
        /// Get Dalrifen convert type from PDF/A conformance and part.
        /// </summary>
        /// <returns>Convert type; -1 if none.</returns>
        private int GenerateConvertType()
        {
            // Maps conformance and part to an integer that Save casts to PDFAConvertType; for
            // example, 'B' with part 2 returns 6 and 'U' with part 3 returns 14. 'A' maps only for
            // part 1. 'E' and 'F' map only for part 4, and any other PDF/A document with part 4
            // gets 16. Every other combination returns -1, which means no conversion.
            if (m_chConformance == 'A')
            {
                switch (m_nPart)
                {
                    case 1:
                        return 0;

                    default:
                        break;
                }
            }
            else if (m_chConformance == 'B')
            {
                switch (m_nPart)
                {
                    case 1:
                        return 2;

                    case 2:
                        return 6;

                    case 3:
                        return 12;

                    default:
                        break;
                }
            }
            else if (m_chConformance == 'U')
            {
                switch (m_nPart)
                {
                    case 2:
                        return 8;
                    case 3:
                        return 14;
                    default:
                        break;
                }
            }
            else if (m_chConformance == 'E' && m_nPart == 4)
            {
                return 18;
            }
            else if (m_chConformance == 'F' && m_nPart == 4)
            {
                return 20;
            }
            else if (IsPDFA && m_nPart == 4)
            {
                return 16;
            }
            return -1;
        }

        /// <summary>
        /// Save PDF/A file to the target file path
        /// </summary>
        /// <param name="strPath">Target file path.</param>
        /// <param name="oPDFSaveSettings">PDF save setting: used to check if auto PDF/A conversion is enabled.</param>
        internal void Save(string strPath, IPDFSaveSettings oPDFSaveSettings = null, bool bConvertAllPDFAConformance = false, bool bCheckAndFixPDFUA = false)
        {
            // A closed instance writes nothing and returns silently.
            if (!IsOpened)
            {
                return;
            }
            try
            {
                if (m_bIsPDFA)
                {
                    // Both fixes edit m_oDocument before either save branch runs, so the
                    // unconverted save below also writes them.
                    FixXMPCompliance(m_oDocument);
                    FixImageMaskCompliance(m_oDocument);
                    int nConvertType = -1;
                    // Conversion is attempted for part-1 B documents when the settings enable
                    // PDFAConversion, or for any mapped combination when
                    // bConvertAllPDFAConformance is set. Otherwise nConvertType stays -1 and the
                    // document is saved as it is.
                    if ((m_nPart == 1 && m_bIsPDFAConformanceB && oPDFSaveSettings != null && oPDFSaveSettings.PDFAConversion) || bConvertAllPDFAConformance)
                    {
                        nConvertType = GenerateConvertType();
                    }

                    // NOTE:
                    //      PDF/A-4f documents are saved without conversion.
                    if (nConvertType != -1 && nConvertType != 20)
                    {
                        PDFAConvertType eConvertType = (PDFAConvertType)nConvertType;

                        using (PDFAConvertParams convertParams = new PDFAConvertParams())
                        {
                            convertParams.AbortIfXFAIsPresent = true;

                            // CloneAsPDFADocument yields a separate document. m_oDocument is not
                            // replaced, and the converted copy is disposed once it has been
                            // written to strPath.
                            PDFAConvertResult result = m_oDocument.CloneAsPDFADocument(eConvertType, convertParams);
                            using (Document convertedDoc = result.PDFADocument)
                            {
                                // The converter's own save flags are kept, and only the Linearized
                                // bit is carried over from GenerateSaveFlags.
                                SaveFlags saveFlags = result.PDFASaveFlags | (GenerateSaveFlags() & SaveFlags.Linearized);

                                convertedDoc.Save(saveFlags, strPath);
                                convertedDoc.Close();
                            }
                        }
                    }
                    else
                    {
                        m_oDocument.Save(GenerateSaveFlags(), strPath);
                    }
                }
                else
                {
                    // PDF/UA fixes run only for documents not recognized as PDF/A, and only on
                    // request. They edit m_oDocument before it is written.
                    if (bCheckAndFixPDFUA)
                    {
                        CheckAndFixPDFUA();
                    }

                    m_oDocument.Save(GenerateSaveFlags(), strPath);
                }
            }
            catch (System.Exception)
            {
                throw;
            }
        }
        #endregion

        #region Write to stream
        /// <summary>
        /// Save the output PDF file to the stream.
        /// </summary>
        /// <param name="oMemStream">Target stream.</param>
        internal void Save(MemoryStream oMemStream)
        {
            if (IsOpened)
            {
                // Writes the whole document into the given stream with the flags chosen by
                // GenerateSaveFlags. A closed instance writes nothing.
                m_oDocument.Save(GenerateSaveFlags(), oMemStream);
            }
        }
        #endregion

        #region Compress
        /// <summary>
        /// Compress to file path.
        /// </summary>
        /// <param name="strOutputPath">Output file path.</param>
        internal void CompressTo(string strOutputPath, bool bRecompressAll = false, DorvolinPdfDLCompressionQuality eDorvolinDLCompressionQuality = DorvolinPdfDLCompressionQuality.Minimum)
        {
            // A failed open makes compression a no-op, with no output file written.
            if (m_oDocument != null)
            {
                // Pending edits such as replaced images or removed pages are saved in place before
                // the optimizer reads the document.
                m_oDocument.Save(SaveFlags.Full);
                using (PDFOptimizer optimizer = new PDFOptimizer())
                {
                    // Full-image uncompression is enabled only for documents with more than 10
                    // pages whose input exceeded 4 MiB (4,194,304 bytes). An 11-page 5 MB input
                    // turns it on; a 10-page input never does.
                    optimizer.SetOption(OptimizerOption.UNCOMPRESS_FULLIMAGE, m_oDocument.NumPages > 10 && m_lOriginalLength > 4 * 1024 * 1024);
                    // LineArt images always get JBIG2 at the requested quality, whatever
                    // bRecompressAll says.
                    optimizer.SetRecompressionType(CompressImageType.LineArt, CompressionType.JBIG2);
                    optimizer.SetCompressionQuality(CompressImageType.LineArt, GetCompressQuality(eDorvolinDLCompressionQuality));

                    if (bRecompressAll)
                    {
                        // Codec choice: PDF/A-1 gets JPEG for color and mono, with the indexed
                        // base colorspace option off. Other PDF/A parts get JPEG2000, with the
                        // indexed colorspace option off. Non-PDF/A documents get JPEG2000 with
                        // neither option changed.
                        if (m_bIsPDFA && m_nPart == 1)
                        {
                            optimizer.SetRecompressionType(CompressImageType.Color, CompressionType.JPEG);
                            optimizer.SetCompressionQuality(CompressImageType.Color, GetCompressQuality(eDorvolinDLCompressionQuality));
                            optimizer.SetRecompressionType(CompressImageType.Mono, CompressionType.JPEG);
                            optimizer.SetCompressionQuality(CompressImageType.Mono, GetCompressQuality(eDorvolinDLCompressionQuality));
                            optimizer.SetOption(OptimizerOption.COMPRESS_INDEXED_BASE_COLORSPACE, false);
                        }
                        else if (m_bIsPDFA)
                        {
                            optimizer.SetRecompressionType(CompressImageType.Color, CompressionType.JPEG2000);
                            optimizer.SetCompressionQuality(CompressImageType.Color, GetCompressQuality(eDorvolinDLCompressionQuality));
                            optimizer.SetRecompressionType(CompressImageType.Mono, CompressionType.JPEG2000);
                            optimizer.SetCompressionQuality(CompressImageType.Mono, GetCompressQuality(eDorvolinDLCompressionQuality));
                            optimizer.SetOption(OptimizerOption.COMPRESS_INDEXED_COLORSPACE, false);
                        }
                        else
                        {
                            optimizer.SetRecompressionType(CompressImageType.Color, CompressionType.JPEG2000);
                            optimizer.SetCompressionQuality(CompressImageType.Color, GetCompressQuality(eDorvolinDLCompressionQuality));
                            optimizer.SetRecompressionType(CompressImageType.Mono, CompressionType.JPEG2000);
                            optimizer.SetCompressionQuality(CompressImageType.Mono, GetCompressQuality(eDorvolinDLCompressionQuality));
                        }

                        optimizer.SetOption(OptimizerOption.RECOMPRESS_FULLIMAGE, true);
                    }
                    else
                    {
                        // RECOMPRESS_FULLIMAGE is on in both branches, so bRecompressAll only
                        // decides the color and mono codec settings.
                        optimizer.SetOption(OptimizerOption.RECOMPRESS_FULLIMAGE, true);
                    }
                    // The optimized result goes to strOutputPath. m_oDocument keeps its input
                    // unless the PDF/A branch below reopens it.
                    optimizer.Optimize(m_oDocument, strOutputPath);

                    // For PDF/A, the output is reopened into m_oDocument, fixed again, and saved
                    // back in place. From then on this instance refers to the output file, while
                    // its cached page count and flags keep their values from the original open.
                    if (m_bIsPDFA)
                    {
                        m_oDocument.Dispose();
                        m_oDocument = new Document(strOutputPath);
                        FixXMPCompliance(m_oDocument);
                        FixImageMaskCompliance(m_oDocument);
                        m_oDocument.Save(GenerateSaveFlags());
                    }
                }
            }
        }
        #endregion

        #region PDF Manipulation
        /// <summary>
        /// Replace pages by another file path pdf.
        /// Currently is used by duplicated pages topmost API.
        /// </summary>
        /// <param name="oPageIndicesToBeReplaced">Page indices that will get replaced.</param>
        /// <param name="strFilePath">Source pdf file path.</param>
        public int[] ReplacePages(int[] oPageIndicesToBeReplaced, string strFilePath)
        {
            // Returns the target indices that were processed. The array is empty when the instance
            // is closed or the path is empty, missing, or lacks a .pdf extension.
            List<int> replacedPageList = new List<int>();
            if (IsOpened && !string.IsNullOrEmpty(strFilePath) && File.Exists(strFilePath) && IsPDF(strFilePath))
            {
                using (Document oDocument = new Document(strFilePath))
                {
                    // Source page k replaces target page oPageIndicesToBeReplaced[k]. Entries past
                    // the source's page count are skipped, so five indices against a 3-page file
                    // replace only the first three.
                    for (int replaceCount = 0; replaceCount < oPageIndicesToBeReplaced.Length; replaceCount++)
                    {
                        if (replaceCount < oDocument.NumPages)
                        {
                            try
                            {
                                m_oDocument.ReplacePages(oPageIndicesToBeReplaced[replaceCount], oDocument, replaceCount, 1, true);
                            }
                            catch (LibraryException loEx)
                            {
                                // HandleException swallows the two tolerated error codes and
                                // rethrows the rest. After a tolerated failure the index is still
                                // added to the result.
                                HandleException(loEx);
                            }
                            replacedPageList.Add(oPageIndicesToBeReplaced[replaceCount]);
                        }
                    }
                    oDocument.Close();
                }
            }
            return replacedPageList.ToArray();
        }

        /// <summary>
        /// Insert pages from the target page file. Used on Scanned pages.
        /// </summary>
        /// <param name="nInsertAfterPageIndex">-1 = insert first.</param>
        /// <param name="strFilePath">Source PDF file path.</param>
        /// <param name="nNumPages">Number of page to be inserted; 0 means ALL.</param>
        /// <returns>Number of inserted pages.</returns>
        public int InsertPages(int nInsertAfterPageIndex, string strFilePath, int nStartPageIndex, int nNumPages)
        {
            int retVal = 0;
            // A negative nNumPages returns 0 without opening the file. The extension check is the
            // only test that the file is a PDF.
            if (IsOpened && !string.IsNullOrEmpty(strFilePath) && File.Exists(strFilePath) && IsPDF(strFilePath) && nNumPages >= 0)
            {
                using (Document oDocument = new Document(strFilePath))
                {
                    try
                    {
                        // -3 => NP_ALL
                        m_oDocument.InsertPages(nInsertAfterPageIndex, oDocument, nStartPageIndex, nNumPages > 0 ? nNumPages : -3, PageInsertFlags.All);
                    }
                    catch (LibraryException laEx)
                    {
                        HandleException(laEx);
                    }

                    // The count comes from the arguments or from the source page count, not from
                    // the target afterwards, so a tolerated insert failure still reports pages as
                    // inserted.
                    retVal = nNumPages > 0 ? nNumPages : oDocument.NumPages;

                    // A linearized source makes every later save linearize through
                    // GenerateSaveFlags. The cached page count is not updated here.
                    m_bInsertedLinearizedDocument = oDocument.IsLinearized;
                    oDocument.Close();
                }
            }
            return retVal;
        }

        /// <summary>
        /// Delete pages from the specified page index.
        /// </summary>
        /// <param name="nStartPageInt">Start page index.</param>
        /// <param name="nNumPages">Number of page to be deleted; 0 means ALL.</param>
        /// <returns>Number of deleted pages.</returns>
        public int RemovePages(int nStartPageInt, int nNumPages)
        {
            int retVal = 0;
            if (IsOpened && nNumPages >= 0)
            {
                // With 10 pages: start 3 and count 4 deletes pages 3 to 6 and returns 4; count 0
                // deletes 3 to 9 and returns 7; count 20 clamps the end to 9.
                int docLastPageIndex = m_oDocument.NumPages - 1;
                int endPageIndex = nNumPages > 0 ? Math.Min(nStartPageInt + nNumPages - 1, docLastPageIndex) : docLastPageIndex;
                try
                {
                    m_oDocument.DeletePages(nStartPageInt, endPageIndex);
                }
                catch (LibraryException loEx)
                {
                    HandleException(loEx);
                }
                // The returned count is computed from the indices, so it is reported even after a
                // tolerated deletion failure. The cached page count is unchanged.
                retVal = endPageIndex - nStartPageInt + 1;
            }
            return retVal;
        }
        #endregion

        #region Add custom properties
        /// <summary>
        /// Add Custom Property
        /// </summary>
        /// <param name="strKey">Property name.</param>
        /// <param name="strValue">Property value.</param>
        public void AddCustomProperty(string strKey, string strValue)
        {
            // PDF/A-4 documents go through SetInfo. All others get the value put straight into the
            // Info dictionary under strKey as a text string.
            if (IsPDFA && m_nPart == 4)
            {
                m_oDocument.SetInfo(strKey, strValue);
            }
            else
            {
                using (PDFName oName = new PDFName(strKey, m_oDocument, false))
                {
                    using (PDFString oPDFString = new PDFString(strValue, m_oDocument, false, false))
                    {
                        m_oDocument.InfoDict.Put(strKey, oPDFString);
                    }
                }
            }
        }
        #endregion

        #region PDFA4f
        internal bool CheckAndFixPDFA4f()
        {
            // Only PDF/A-4f documents are touched, and the result is
            // CheckAndFixEmbeddedFilesElement's. Any other combination returns true with no
            // change.
            if (m_chConformance == 'F' && m_nPart == 4)
            {
                return CheckAndFixEmbeddedFilesElement();
            }
            return true;
        }
        #endregion

        #region PDFUA
        public int PDFUAId
        {
            get
            {
                return m_nPDFUAId;
            }
            set
            {
                m_nPDFUAId = value;
            }
        }

        internal int CheckAndFixPDFUA()
        {
            // PDFUAId 0 does nothing and returns 0. Part 1 also fills empty link annotation
            // contents, and every non-zero part wraps images and paths as artifacts. The return
            // value is the sum of both counts.
            if (PDFUAId != 0)
            {
                int fixedCount = 0;

                if (PDFUAId == 1)
                {
                    fixedCount = CheckAndFixLinkAnnotInPDFUA1();
                }
                fixedCount += CheckAndFixArtifactContent();

                return fixedCount;
            }
            return 0;
        }
        #endregion
        #endregion

        #region Private methods
        private void Initialize()
        {
            if (m_oDocument != null)
            {
                // NOTE:
                //      We need to perform unsecure here; otherwise, we CANNOT check XMP metadata;
                if (m_oDocument.PermRequest("", PermissionRequestOperation.PrintHigh))
                {
                    // Try to unsecure.
                    m_oDocument.Unsecure();
                }

                if (m_oDocument.XMPMetadata != null)
                {
                    // The B flag and the PDF/A flag come from plain substring searches of the XMP
                    // text, in attribute form (pdfaid:conformance="B") or element form. Any other
                    // spelling is not matched here.
                    m_bIsPDFAConformanceB = m_oDocument.XMPMetadata.Contains("pdfaid:conformance=\"B\"") || m_oDocument.XMPMetadata.Contains("<pdfaid:conformance>B</pdfaid:conformance>");
                    m_bIsPDFA = m_oDocument.XMPMetadata.Contains("pdfaid:conformance=\"A\"") || m_oDocument.XMPMetadata.Contains("<pdfaid:conformance>A</pdfaid:conformance>") || m_bIsPDFAConformanceB || m_oDocument.XMPMetadata.Contains("pdfaid:conformance=\"U\"") || m_oDocument.XMPMetadata.Contains("<pdfaid:conformance>U</pdfaid:conformance>");
                    if (m_bIsPDFA)
                    {
                        // The part is parsed only once a conformance string has marked the
                        // document as PDF/A. Both search strings, 'pdfaid:part="' and
                        // '<pdfaid:part>', are 13 characters long, so the substring starts at the
                        // digits. For pdfaid:part="2" the text up to the next quote is "2", and
                        // m_nPart becomes 2.
                        int nPos = m_oDocument.XMPMetadata.IndexOf("pdfaid:part=\"");
                        if (nPos > 0)
                        {
                            string strPart = m_oDocument.XMPMetadata.Substring(nPos + 13);
                            strPart = strPart.Substring(0, strPart.IndexOf("\""));
                            Int32.TryParse(strPart, out m_nPart);
                        }
                        else
                        {
                            nPos = m_oDocument.XMPMetadata.IndexOf("<pdfaid:part>");
                            if (nPos > 0)
                            {
                                string strPart = m_oDocument.XMPMetadata.Substring(nPos + 13);
                                strPart = strPart.Substring(0, strPart.IndexOf("<"));
                                Int32.TryParse(strPart, out m_nPart);
                            }
                        }
                    }

                    // The letter is checked in the order U, then B, then A, so metadata holding
                    // several conformance strings resolves to the first of these found.
                    if (m_oDocument.XMPMetadata.Contains("pdfaid:conformance=\"U\"") || m_oDocument.XMPMetadata.Contains("<pdfaid:conformance>U</pdfaid:conformance>"))
                    {
                        m_chConformance = 'U';
                    }
                    else if (m_oDocument.XMPMetadata.Contains("pdfaid:conformance=\"B\"") || m_oDocument.XMPMetadata.Contains("<pdfaid:conformance>B</pdfaid:conformance>"))
                    {
                        m_chConformance = 'B';
                    }
                    else if (m_oDocument.XMPMetadata.Contains("pdfaid:conformance=\"A\"") || m_oDocument.XMPMetadata.Contains("<pdfaid:conformance>A</pdfaid:conformance>"))
                    {
                        m_chConformance = 'A';
                    }
                    else
                    {
                        // This fallback runs only when no literal conformance string matched. It
                        // reads conformance and part through the PDF/A identification namespace,
                        // so letters such as E or F used by GenerateConvertType reach the fields
                        // only this way. A part above zero marks the document as PDF/A whatever
                        // the letter is.
                        string strxmlns = "http://www.aiim.org/pdfa/ns/id/";
                        string strConformance = m_oDocument.GetXMPMetadataProperty(strxmlns, "pdfaid:conformance");
                        if (!string.IsNullOrEmpty(strConformance))
                        {
                            m_chConformance = strConformance[0];
                        }

                        string strPart = m_oDocument.GetXMPMetadataProperty(strxmlns, "pdfaid:part");
                        if (!string.IsNullOrEmpty(strPart))
                        {
                            Int32.TryParse(strPart, out m_nPart);
                        }

                        if (m_nPart > 0)
                        {
                            m_bIsPDFA = true;
                        }
                    }

                    // The PDF/UA part is read through its own namespace, whether or not the
                    // document is PDF/A.
                    string strPDFUAIdPart = m_oDocument.GetXMPMetadataProperty("http://www.aiim.org/pdfua/ns/id/", "pdfuaid:part");
                    if (!string.IsNullOrEmpty(strPDFUAIdPart))
                    {
                        Int32.TryParse(strPDFUAIdPart, out m_nPDFUAId);
                    }
                }

                // The page count and linearization are captured even when the document has no XMP
                // metadata.
                m_nPageCount = m_oDocument.NumPages;

                m_bIsLinearized = m_oDocument.IsLinearized;
            }
        }

        /// <summary>
        /// Copy images from source to destination.
        /// </summary>
        /// <param name="srcContent">Source content.</param>
        /// <param name="destContent">Destination content.</param>
        private void CopyImages(Content srcContent, Content destContent, bool bTextUnderImage)
        {
            // With bTextUnderImage false, the existing destination elements are lifted out first
            // and re-added after the source elements, so they paint over the copied content. With
            // true, the source elements are appended after the existing content and paint over it.
            List<Element> tempList = new List<Element>();
            if (!bTextUnderImage)
            {
                while (destContent.NumElements > 0)
                {
                    tempList.Add(destContent.GetElement(0));
                    destContent.RemoveElement(0);
                }
            }

            // Every top-level source element is added, whatever its type.
            for (int srcIndex = 0; srcIndex < srcContent.NumElements; srcIndex++)
            {
                using (Element element = srcContent.GetElement(srcIndex))
                {
                    destContent.AddElement(element);
                }
            }

            foreach (Element element in tempList)
            {
                destContent.AddElement(element);
                // Each lifted element is disposed once it has been re-added.
                element.Dispose();
            }
        }

        /// <summary>
        /// Copy text elements from srcContent to destContent.
        /// </summary>
        /// <param name="srcContent">Source content.</param>
        /// <param name="destContent">Destination content.</param>
        private void CopyTexts(Content srcContent, Content destContent, bool bIncludePath, bool bTextUnderImage)
        {
            // Copies Text elements, and Path elements when bIncludePath is set. Container, Form
            // and Group elements are cloned, emptied and refilled by recursion, and are added only
            // if something was copied into them. Images and other types are skipped.
            int startIndex = bTextUnderImage ? srcContent.NumElements - 1 : 0;
            // Direction: with bTextUnderImage the source is walked last to first and each leaf is
            // added at position -1; otherwise it is walked first to last and appended. Nested
            // clones are always appended.
            while (bTextUnderImage ? startIndex >= 0 : startIndex < srcContent.NumElements)
            {
                using (Element element = srcContent.GetElement(startIndex))
                {
                    if (element is Text)
                    {
                        if (bTextUnderImage)
                        {
                            destContent.AddElement(element, -1);
                        }
                        else
                        {
                            destContent.AddElement(element);
                        }
                    }
                    else if (element is Path)
                    {
                        if (bIncludePath)
                        {
                            if (bTextUnderImage)
                            {
                                destContent.AddElement(element, -1);
                            }
                            else
                            {
                                destContent.AddElement(element);
                            }
                        }
                    }
                    else if (element is Container)
                    {
                        // The clone is emptied before the recursion, so it ends up holding only
                        // the text and paths copied into it.
                        using (Container container = (Container)element.Clone())
                        {
                            while (container.Content.NumElements > 0)
                            {
                                container.Content.RemoveElement(0);
                            }
                            CopyTexts((element as Container).Content, container.Content, bIncludePath, bTextUnderImage);
                            if (container.Content.NumElements > 0)
                            {
                                destContent.AddElement(container);
                            }
                        }
                    }
                    else if (element is Form)
                    {
                        using (Form form = (Form)element.Clone())
                        {
                            while (form.Content.NumElements > 0)
                            {
                                form.Content.RemoveElement(0);
                            }
                            CopyTexts(((Form)element).Content, form.Content, bIncludePath, bTextUnderImage);
                            if (form.Content.NumElements > 0)
                            {
                                destContent.AddElement(form);
                            }
                        }
                    }
                    else if (element is Group)
                    {
                        using (Group group = (Group)element.Clone())
                        {
                            while (group.Content.NumElements > 0)
                            {
                                group.Content.RemoveElement(0);
                            }
                            CopyTexts((element as Group).Content, group.Content, bIncludePath, bTextUnderImage);
                            if (group.Content.NumElements > 0)
                            {
                                destContent.AddElement(group);
                            }
                        }
                    }
                }
                startIndex = bTextUnderImage ? startIndex - 1 : startIndex + 1;
            }
        }

        /// <summary>
        /// Copy text elements from this C# instance to the PDF file.
        /// </summary>
        /// <param name="oPageIndices">Page indices to be copied from the C# instance.</param>
        /// <param name="strPdfFilePath">Source of PDF file to get the text applied.</param>
        internal void CopyTextsToFile(int[] oPageIndices, string strPdfFilePath, bool bIncludePath, bool bTextUnderImage)
        {
            // Target page i receives text from this document's page oPageIndices[i], so the target
            // file needs at least as many pages as the array has entries. The target is saved in
            // place at strPdfFilePath.
            using (Document oDoc = new Document(strPdfFilePath))
            {
                for (int iPageIndex = 0; iPageIndex < oPageIndices.Length; iPageIndex++)
                {
                    using (Page oSrcPage = m_oDocument.GetPage(oPageIndices[iPageIndex]))
                    {
                        using (Page oDestPage = oDoc.GetPage(iPageIndex))
                        {
                            CopyTexts(oSrcPage.Content, oDestPage.Content, bIncludePath, bTextUnderImage);
                            oDestPage.UpdateContent();
                        }
                    }
                }
                oDoc.Save(SaveFlags.Full);
                oDoc.Close();
            }
        }

        /// <summary>
        /// Get maximum document-believed dpi and whether it is image-gray or image-bitonal.
        /// </summary>
        /// <param name="content">Original content.</param>
        /// <param name="maxDpi">DPI.</param>
        /// <param name="bIsGray">Is gray or bitonal.</param>
        /// <param name="bIsBitonal">Is bitonal.</param>
        private void GetImageParams(Content content, ref Tuple<int, int> maxDpi, ref bool bIsGray, ref bool bIsBitonal)
        {
            // Each element's dpi is folded into maxDpi with Math.Max on each axis separately, so a
            // 300 x 150 image next to a path gives 300 x 200. Nested contents fold into tempDpis
            // through the recursive call.
            Tuple<int, int> tempDpis = new Tuple<int, int>(0, 0);
            for (int i = 0; i < content.NumElements; i++)
            {
                using (Element element = content.GetElement(i))
                {
                    if (element is Image)
                    {
                        Image image = element as Image;
                        // Any image not in DeviceGray clears the gray flag, and any image not at 1
                        // bit per component clears the bitonal flag.
                        if (image.ColorSpace.Name != ColorSpace.DeviceGray.Name)
                        {
                            bIsGray = false;
                        }
                        if (image.BitsPerComponent != 1)
                        {
                            bIsBitonal = false;
                        }
                        Tuple<int, int> imageDpis = GetImageDpi(element as Image);
                        tempDpis = imageDpis;
                    }
                    else if (element is Path)
                    {
                        Path path = element as Path;
                        // A path clears the gray flag when either its fill or its stroke color
                        // space is not DeviceGray. Paths never clear the bitonal flag.
                        if (path.GraphicState.FillColor.Space.Name != ColorSpace.DeviceGray.Name ||
                            path.GraphicState.StrokeColor.Space.Name != ColorSpace.DeviceGray.Name)
                        {
                            bIsGray = false;
                        }
                        // Paths contribute a fixed 200 dpi on both axes, so a page of vector art
                        // alone renders at 200 dpi.
                        tempDpis = new Tuple<int, int>(200, 200);
                    }
                    else if (element is Container)
                    {
                        using (Content cont = (element as Container).Content)
                        {
                            GetImageParams(cont, ref tempDpis, ref bIsGray, ref bIsBitonal);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content cont = (element as Group).Content)
                        {
                            GetImageParams(cont, ref tempDpis, ref bIsGray, ref bIsBitonal);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content cont = (element as Form).Content)
                        {
                            GetImageParams(cont, ref tempDpis, ref bIsGray, ref bIsBitonal);
                        }
                    }
                    else
                    {
                        // Text and other element kinds change neither the flags nor the dpi.
                        continue;
                    }
                    maxDpi = new Tuple<int, int>(Math.Max(maxDpi.Item1, tempDpis.Item1), Math.Max(maxDpi.Item2, tempDpis.Item2));
                }
            }
        }

        /// <summary>
        /// Get dpi from image according to its native resolution.
        /// </summary>
        /// <param name="img">Image element.</param>
        /// <returns>DPI</returns>
        private Tuple<int, int> GetImageDpi(Image img)
        {
            // Dpi per axis is pixels × 72 divided by the matrix A or D entry, taken as the placed
            // size in points. 2550 pixels placed across 612 points gives 300.
            double w_inch = img.Width * 72.0;
            double h_inch = img.Height * 72.0;
            double w_dpi = Math.Abs(w_inch / img.Matrix.A);
            // Math.Abs keeps the dpi positive for images drawn with a negative scale, such as a
            // vertical flip.
            double h_dpi = Math.Abs(h_inch / img.Matrix.D);
            return new Tuple<int, int>((int)Math.Round(w_dpi), (int)Math.Round(h_dpi));
        }

        /// <summary>
        /// Remove non-image objects.
        /// </summary>
        /// <param name="content">Page content.</param>
        private void RemoveNonImageObjects(Content content, bool bRemovePath)
        {
            // With bRemoveImage false, RemoveObjects deletes every leaf element other than images
            // at each nesting level, including text. Paths are deleted only when bRemovePath is
            // set.
            RemoveObjects(content, false, bRemovePath);
        }

        /// <summary>
        /// Remove image objects.
        /// </summary>
        /// <param name="content">Page content.</param>
        private void RemoveImages(Content content, bool bRemovePath)
        {
            // With bRemoveImage true, images are deleted, and paths too when bRemovePath is set.
            // Text and other leaves are kept.
            RemoveObjects(content, true, bRemovePath);
        }

        /// <summary>
        /// Compute total size of images in bytes.
        /// </summary>
        /// <param name="oContent">Content</param>
        /// <returns>Size of images.</returns>
        private int ComputeImagesSize(Content oContent)
        {
            // Sums the stream length of every image at any nesting depth. Content without images
            // yields 0.
            int totalSize = 0;
            for (int i = 0; i < oContent.NumElements; i++)
            {
                using (Element element = oContent.GetElement(i))
                {
                    if (element is Image)
                    {
                        Image oImage = element as Image;
                        totalSize += oImage.Stream.Length;
                    }
                    else if (element is Container)
                    {
                        using (Content cont = (element as Container).Content)
                        {
                            totalSize += ComputeImagesSize(cont);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content cont = (element as Group).Content)
                        {
                            totalSize += ComputeImagesSize(cont);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content cont = (element as Form).Content)
                        {
                            totalSize += ComputeImagesSize(cont);
                        }
                    }
                }
            }
            return totalSize;
        }

        /// <summary>
        /// Remove specified elements. The element indices are stored in deferred lists.
        /// </summary>
        /// <param name="oContent">Original content.</param>
        /// <param name="bRemoveImage">Remove image elements.</param>
        /// <param name="bRemovePath">Remove path elements.</param>
        private void RemoveObjects(Content oContent, bool bRemoveImage, bool bRemovePath)
        {
            // Rules: an image goes when bRemoveImage is set, a path when bRemovePath is set, and
            // any other leaf when bRemoveImage is not set. Nested contents are handled at once by
            // recursion, but the Container, Group and Form wrappers themselves are never removed.
            List<int> oDeferred = new List<int>();
            for (int i = 0; i < oContent.NumElements; i++)
            {
                using (Element element = oContent.GetElement(i))
                {
                    if (element is Image)
                    {
                        if (bRemoveImage)
                        {
                            oDeferred.Add(i);
                        }
                    }
                    else if (element is Path)
                    {
                        if (bRemovePath)
                        {
                            oDeferred.Add(i);
                        }
                    }
                    else if (element is Container)
                    {
                        using (Content cont = (element as Container).Content)
                        {
                            RemoveObjects(cont, bRemoveImage, bRemovePath);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content cont = (element as Group).Content)
                        {
                            RemoveObjects(cont, bRemoveImage, bRemovePath);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content cont = (element as Form).Content)
                        {
                            RemoveObjects(cont, bRemoveImage, bRemovePath);
                        }
                    }
                    else
                    {
                        if (!bRemoveImage)
                        {
                            oDeferred.Add(i);
                        }
                    }
                }
            }

            // Indices were recorded in ascending order, so walking the list from its end removes
            // the highest index first and keeps the smaller recorded indices valid.
            for (int i = oDeferred.Count - 1; i >= 0; i--)
            {
                using (Element oElement = oContent.GetElement(i))
                {
                    oContent.RemoveElement(oDeferred[i]);
                }
            }
        }

        #region SaveBitmap
        /// <summary>
        /// Save BMP to stream and file.
        /// </summary>
        /// <param name="outStream">Output stream; may be null.</param>
        /// <param name="strCompositeImagePath">Output file path; may be empty.</param>
        /// <param name="bmp">Bitmap to save.</param>
        /// <returns>true if saved; false otherwise.</returns>
        private bool SaveBitmap(Stream outStream, string strCompositeImagePath, Bitmap bmp)
        {
            // Writes a BMP to the stream, the path, or both. Success means the stream was written
            // or the file exists afterwards; with no stream and an empty path the result is false.
            // Exceptions from writing reach the caller.
            bool bSuccess = false;
            if (outStream != null)
            {
                bmp.Save(outStream, ImageFormat.Bmp);
                bSuccess = true;
            }

            if (!string.IsNullOrEmpty(strCompositeImagePath))
            {
                bmp.Save(strCompositeImagePath, ImageFormat.Bmp);
                if (!bSuccess && File.Exists(strCompositeImagePath))
                {
                    bSuccess = true;
                }
            }

            return bSuccess;
        }
        #endregion

        #region Compression
        /// <summary>
        /// Convert subjunctive quality to Dalrifen compress quality.
        /// </summary>
        /// <param name="eDorvolinDLCompressionQuality">Requested quality.</param>
        /// <returns>Dalrifen compress quality.</returns>
        private CompressQuality GetCompressQuality(DorvolinPdfDLCompressionQuality eDorvolinDLCompressionQuality)
        {
            // Each named level maps to the matching library level. Any other value keeps
            // CompressOptimized.
            CompressQuality eCompressQyality = CompressQuality.CompressOptimized;

            switch (eDorvolinDLCompressionQuality)
            {
                case DorvolinPdfDLCompressionQuality.Minimum:
                    eCompressQyality = CompressQuality.CompressMinimum;
                    break;
                case DorvolinPdfDLCompressionQuality.Low:
                    eCompressQyality = CompressQuality.CompressLow;
                    break;
                case DorvolinPdfDLCompressionQuality.Medium:
                    eCompressQyality = CompressQuality.CompressMedium;
                    break;
                case DorvolinPdfDLCompressionQuality.High:
                    eCompressQyality = CompressQuality.CompressHigh;
                    break;
                case DorvolinPdfDLCompressionQuality.Maximum:
                    eCompressQyality = CompressQuality.CompressMaximum;
                    break;
                case DorvolinPdfDLCompressionQuality.Lossless:
                    eCompressQyality = CompressQuality.CompressLossless;
                    break;
            }

            return eCompressQyality;
        }
        #endregion

        #region Page classification
        /// <summary>
        /// Check if the Page has image elements. Whole group will be checked level by level;
        /// </summary>
        /// <param name="content">Page content.</param>
        /// <returns>true if an image element was found.</returns>
        private bool HasImageElement(Content content)
        {
            // Depth-first search that ends at the first image at any nesting level; both the break
            // and the loop condition stop the scan.
            bool bFoundImgElement = false;
            for (int iElementIndex = 0; iElementIndex < content.NumElements && !bFoundImgElement; iElementIndex++)
            {
                using (Element element = content.GetElement(iElementIndex))
                {
                    if (element is Image)
                    {
                        bFoundImgElement = true;
                        break;
                    }
                    else if (element is Container)
                    {
                        using (Content cont = (element as Container).Content)
                        {
                            bFoundImgElement = HasImageElement(cont);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content cont = (element as Group).Content)
                        {
                            bFoundImgElement = HasImageElement(cont);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content cont = (element as Form).Content)
                        {
                            bFoundImgElement = HasImageElement(cont);
                        }
                    }
                }
            }

            return bFoundImgElement;
        }

        /// <summary>
        /// Check if the Page has text elements.
        /// </summary>
        /// <param name="content">Page content.</param>
        /// <returns>true if a non-blank text element was found.</returns>
        private bool HasTextElement(Content content)
        {
            // A Text element counts only when one of its runs has characters other than
            // whitespace, so a page holding only blank runs is treated as textless.
            bool bFoundTextElement = false;
            for (int i = 0; i < content.NumElements && !bFoundTextElement; i++)
            {
                using (Element element = content.GetElement(i))
                {
                    if (element is Text)
                    {
                        Text text = (Text)element;
                        for (int runIndex = 0; runIndex < text.NumberOfRuns; runIndex++)
                        {
                            using (TextRun run = text.GetRun(runIndex))
                            {
                                bFoundTextElement = run.Text.Trim().Length > 0;
                            }

                            if (bFoundTextElement)
                            {
                                break;
                            }
                        }
                    }
                    else if (element is Container)
                    {
                        using (Content cont = (element as Container).Content)
                        {
                            bFoundTextElement = HasTextElement(cont);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content cont = (element as Group).Content)
                        {
                            bFoundTextElement = HasTextElement(cont);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content cont = (element as Form).Content)
                        {
                            bFoundTextElement = HasTextElement(cont);
                        }
                    }
                }
            }
            return bFoundTextElement;
        }
        #endregion

        #region IsPDF
        private bool IsPDF(string strPath)
        {
            // Only the extension is checked, trimmed and case-insensitive, so report.PDF passes.
            // The file's bytes are not inspected.
            string ext = System.IO.Path.GetExtension(strPath);
            return string.Compare(ext.Trim(), ".pdf", true) == 0;
        }
        #endregion

        #region SaveFlags
        private SaveFlags GenerateSaveFlags()
        {
            // Full is always set. Linearized is added when the opened document or the most
            // recently inserted one was linearized.
            return (m_bIsLinearized || m_bInsertedLinearizedDocument) ? SaveFlags.Full | SaveFlags.Linearized : SaveFlags.Full;
        }
        #endregion

        #region Exception
        private void HandleException(LibraryException ex)
        {
            // The two listed error codes are swallowed, so the caller carries on after them. Every
            // other library error is rethrown.
            if (ex.ErrorCode != 1074855937 && ex.ErrorCode != 1074855942)
            {
                throw ex;
            }
        }
        #endregion

        #region PDFA
        private void FixXMPCompliance(Document oDocument)
        {
            try
            {
                // Moves each pdfx attribute from the XMP packet into the Info dictionary. For
                // example, pdfx:Label="draft" is deleted from the XMP text and stored as Label
                // with the value draft.
                List<Tuple<string, string>> keyValues = new List<Tuple<string, string>>();

                // The pattern matches only the attribute form with a double-quoted value;
                // element-form pdfx properties are left in place.
                string pattern = @"pdfx:[A-Za-z0-9]+=""[^""]*""";
                string strXMPMetadata = oDocument.XMPMetadata;
                string strNewXMPMetadata = strXMPMetadata;
                Regex searchTerm = new Regex(pattern);
                Match match = searchTerm.Match(strNewXMPMetadata);
                // Each pass removes every copy of the matched text, then searches again from the
                // start. The loop ends once no pdfx attribute remains.
                while (match.Success)
                {
                    strNewXMPMetadata = strNewXMPMetadata.Replace(match.Value, "");

                    string strValue = match.Value.Substring(match.Value.IndexOf("=") + 1);
                    strValue = strValue.Trim(new char[] { '\"' });

                    string strKey = match.Value.Replace("pdfx:", "");
                    strKey = strKey.Substring(0, strKey.IndexOf("="));

                    keyValues.Add(new Tuple<string, string>(strKey, strValue));

                    match = searchTerm.Match(strNewXMPMetadata);
                }

                // The XMP is written back before the Info entries are added. Any exception ends
                // the method silently, even if only part of the work has been done.
                oDocument.XMPMetadata = strNewXMPMetadata;

                foreach (Tuple<string, string> keyvalue in keyValues)
                {
                    oDocument.InfoDict.Put(new PDFName(keyvalue.Item1, oDocument, false), new PDFString(keyvalue.Item2, oDocument, false, false));
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// For PDF/A compliance only; do not remove colorspace here.
        /// This is NOT works for Image in xobject
        /// </summary>
        /// <param name="oContent">Content to process.</param>
        private void FixImageMaskCompliance(Content oContent)
        {
            // For each image whose Mask entry is present, removes ColorSpace from that mask
            // stream's dictionary when its ImageMask entry is true. Container, Group and Form
            // contents are searched by recursion.
            for (int i = 0; i < oContent.NumElements; i++)
            {
                using (Element element = oContent.GetElement(i))
                {
                    if (element is Image)
                    {
                        Image oImage = element as Image;
                        using (PDFObject oPdfObject = oImage.Stream.Dict.Get("Mask"))
                        {
                            if (oPdfObject != null)
                            {
                                PDFStream oPDFStream = (PDFStream)oPdfObject;
                                using (PDFDict oOldLangDict = oPDFStream.Dict)
                                {
                                    PDFBoolean oPDFBoolean = (PDFBoolean)oOldLangDict.Get("ImageMask");
                                    if (oPDFBoolean != null)
                                    {
                                        using (oPDFBoolean)
                                        {
                                            if (oPDFBoolean.Value)
                                            {
                                                oOldLangDict.Remove("ColorSpace");
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else if (element is Container)
                    {
                        using (Content cont = (element as Container).Content)
                        {
                            FixImageMaskCompliance(cont);
                        }
                    }
                    else if (element is Group)
                    {
                        using (Content cont = (element as Group).Content)
                        {
                            FixImageMaskCompliance(cont);
                        }
                    }
                    else if (element is Form)
                    {
                        using (Content cont = (element as Form).Content)
                        {
                            FixImageMaskCompliance(cont);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// For PDF/A compliance only; do not remove colorspace here.
        /// </summary>
        /// <param name="oDocument">Document to process.</param>
        private void FixImageMaskCompliance(Document oDocument)
        {
            // Works on m_oDocument rather than on its parameter. Both call sites pass m_oDocument,
            // so the two are the same document there.
            using (FindImageMaskProc maskProc = new FindImageMaskProc())
            {
                // The enumeration fills m_oImageMask through FindImageMaskProc.Call before any
                // stream is edited.
                m_oDocument.EnumIndirectPDFObjects(maskProc);

                if (maskProc.m_oImageMask.Count > 0)
                {
                    for (int i = 0; i < maskProc.m_oImageMask.Count; i++)
                    {
                        using (PDFStream oPDFStream = (PDFStream)m_oDocument.FindPDFObjectByID(maskProc.m_oImageMask[i]))
                        {
                            using (PDFDict oOldLangDict = oPDFStream.Dict)
                            {
                                PDFBoolean oPDFBoolean = (PDFBoolean)oOldLangDict.Get("ImageMask");
                                if (oPDFBoolean != null)
                                {
                                    using (oPDFBoolean)
                                    {
                                        if (oPDFBoolean.Value)
                                        {
                                            // Only masks whose ImageMask flag is true lose their
                                            // ColorSpace entry.
                                            oOldLangDict.Remove("ColorSpace");
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Add NAMES and EMBBEDEDFILES into the page catalog to make PDF/A valid (if any).
        /// </summary>
        /// <returns>true = processed; false otherwise.</returns>
        private bool CheckAndFixEmbeddedFilesElement()
        {
            // Makes sure the catalog has a Names dictionary, creating one when the key is missing.
            using (PDFName pdfNameNames = new PDFName("Names", m_oDocument, true))
            {
                // Keys are compared to the PDFName with Equals.
                if (m_oDocument.Root.Keys.FirstOrDefault(k => k.Equals(pdfNameNames)) == null)
                {
                    using (PDFDict names = new PDFDict(m_oDocument, true))
                    {
                        m_oDocument.Root.Put(pdfNameNames, names);
                    }
                }
                PDFDict pdfDictNames = m_oDocument.Root.Get(pdfNameNames) as PDFDict;
                // Returns true only when EmbeddedFiles was missing and has been added. It returns
                // false when the entry already exists or Names is not a dictionary.
                if (pdfDictNames != null)
                {
                    using (PDFName pdfNameEmbbededFiles = new PDFName("EmbeddedFiles", m_oDocument, true))
                    {
                        if (pdfDictNames.Keys.FirstOrDefault(k => k.Equals(pdfNameEmbbededFiles)) == null)
                        {
                            using (PDFDict names = new PDFDict(m_oDocument, true))
                            {
                                pdfDictNames.Put(pdfNameEmbbededFiles, names);
                                return true;
                            }
                        }
                    }
                }
            }

            return false;
        }
        #endregion

        #region PDFUA
        /// <summary>
        /// Enclose raw images into artefact type containers to make them PDF/UA.1 compliant by invisible to assistive operations.
        /// </summary>
        /// <returns>Number of marked elements;</returns>
        private int CheckAndFixArtifactContent()
        {
            // Only top-level Image and Path elements of each page are wrapped; nested ones are
            // left as they are. The page loop uses the cached PageCount, and the result counts the
            // wrapped elements.
            int markedElements = 0;

            for (int iPageIndex = 0; iPageIndex < PageCount; iPageIndex++)
            {
                Page oPage = m_oDocument.GetPage(iPageIndex);
                Content oPageContent = oPage.Content;

                // Elements are walked from the last one down to index 0.
                int iElementIndex = oPageContent.NumElements;
                while (iElementIndex > 0)
                {
                    iElementIndex--;
                    Element element = oPageContent.GetElement(iElementIndex);
                    if (element is Image || element is Path)
                    {
                        using (Container oArtifactContainer = new Container())
                        {
                            // Each wrapper gets the Artifact marked-content tag, with the single
                            // moved element as its content.
                            oArtifactContainer.MarkedContentTag = "Artifact";
                            using (Content oNewContent = new Content())
                            {
                                oNewContent.AddElement(element);
                                oArtifactContainer.Content = oNewContent;
                            }
                            oPageContent.RemoveElement(iElementIndex);
                            oPageContent.AddElement(oArtifactContainer, iElementIndex - 1);
                        }
                        markedElements++;
                    }
                }

                // The page content is written back once per page, after all its elements have been
                // processed.
                oPage.UpdateContent();
            }
            return markedElements;
        }
        /// <summary>
        /// Transfer contents from link annotations into contents field inside annotation dictionaries. 
        /// This will upgrade accessibility from using contents in distance location to its reference location.
        /// </summary>
        /// <returns>Number of contents transferred</returns>
        private int CheckAndFixLinkAnnotInPDFUA1()
        {
            // Only link annotations with empty Contents are filled: first from the Destination's
            // string form, otherwise from a URI action's URI entry, or the literal "uri" when that
            // entry is not a string.
            int contentsCount = 0;
            for (int iPageIndex = 0; iPageIndex < m_oDocument.NumPages; iPageIndex++)
            {
                Page pdfPage = m_oDocument.GetPage(iPageIndex);
                for (int iAnnotIndex = 0; iAnnotIndex < pdfPage.NumAnnotations; iAnnotIndex++)
                {
                    Annotation oAnnot = pdfPage.GetAnnotation(iAnnotIndex);
                    if (oAnnot is LinkAnnotation)
                    {
                        LinkAnnotation oLinkAnnot = oAnnot as LinkAnnotation;
                        string annotContents = oLinkAnnot.Contents;
                        if (string.IsNullOrEmpty(annotContents))
                        {
                            if (oLinkAnnot.Destination != null)
                            {
                                oLinkAnnot.Contents = oLinkAnnot.Destination.ToString();
                                contentsCount++;
                            }
                            else if (oLinkAnnot.Action != null && oLinkAnnot.Action.Subtype == "URI")
                            {
                                PDFDict oPdfDict = oLinkAnnot.Action.PDFDict;
                                if (oPdfDict != null)
                                {
                                    PDFString oPDFString = oPdfDict.Get("URI") as PDFString;
                                    oLinkAnnot.Contents = oPDFString != null ? oPDFString.Value : "uri";
                                }

                                // The count also rises for a URI action whose dictionary is null,
                                // though nothing is written in that case.
                                contentsCount++;
                            }
                        }
                    }
                }
            }
            return contentsCount;
        }
        #endregion

        #region FindImageMaskProc
        /// <summary>
        /// Enumeration callback that records the object ID of every indirect stream whose
        /// dictionary has Type XObject and a true ImageMask. It disposes each visited object and
        /// returns true for every call.
        /// </summary>
        private class FindImageMaskProc : PDFObjectEnumProc
        {
            /// <summary>
            /// Filled during EnumIndirectPDFObjects and then read by
            /// FixImageMaskCompliance(Document).
            /// </summary>
            public List<int> m_oImageMask = new List<int>();

            public override bool Call(PDFObject pdfObject, PDFObject pdfObjectValue)
            {
                using (pdfObject)
                {
                    if (pdfObject is PDFStream)
                    {
                        PDFStream stream = pdfObject as PDFStream;
                        using (PDFDict dict = stream.Dict)
                        {
                            using (PDFObject typeObject = dict.Get("Type"))
                            {
                                if (typeObject != null)
                                {
                                    if (typeObject is PDFName)
                                    {
                                        PDFName name = typeObject as PDFName;
                                        if (name.Value == "XObject")
                                        {
                                            using (PDFObject pdfObject1 = dict.Get("ImageMask"))
                                            {
                                                if (pdfObject1 != null && ((PDFBoolean)pdfObject1).Value)
                                                {
                                                    m_oImageMask.Add(pdfObject.ID);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                return true;
            }
        }
        #endregion
        #endregion
    }
}
