/*
 * Drives the PDF manipulator from start to finish on files that TestPdfs builds in a fresh
 * temporary folder for each test. The results are read back with a second PDF reader or with
 * PDFsharp. Every test gets its manipulator through Open, which initializes a compressor on the
 * file's folder before asking it for a manipulator, so that order of calls holds throughout. Page
 * edits, composite page images, text copying, PDF/A and PDF/UA reporting, and files that can't be
 * opened are each judged by what ends up on disk or in the manipulator's properties.
 */
using System.Drawing;
using System.IO;
using PdfSharp.Pdf.IO;
using Xunit;

namespace Galtarix.PDFCompression.Tests
{
    // The manipulator as a PDF module gets it from the compressor (CreatePDFManipulator), on PDFs
    // made for the purpose.
    public class ManipulatorTests
    {
        /// <summary>
        /// Initialize gets the PDF's folder before CreatePDFManipulator is called. OpenPDF is
        /// asserted true even for files the manipulator then holds no page of, as the last test
        /// shows.
        /// </summary>
        private static IPDFManipulator Open(string path)
        {
            IPDFCompressor compressor = new PDFCompressor();
            compressor.Initialize(Path.GetDirectoryName(path));
            IPDFManipulator manipulator = compressor.CreatePDFManipulator();
            Assert.True(manipulator.OpenPDF(path));
            return manipulator;
        }

        [Fact]
        public void PagesAreInsertedReplacedAndRemovedAndTheDocumentSavedWithItsProperty()
        {
            string dir = TestPdfs.Dir();
            string other = TestPdfs.Make(Path.Combine(dir, "other.pdf"), "tt");
            IPDFManipulator manipulator = Open(TestPdfs.Make(Path.Combine(dir, "in.pdf"), "iti"));
            Assert.Equal(3, manipulator.PageCount);

            // The counts add up to the saved file: 3 pages, plus the 2 pages of other.pdf
            // inserted, minus the 2 removed, leaves the 3 asserted below. The calls return 2, 1
            // and 2, matching the pages inserted, replaced and removed.
            Assert.Equal(2, manipulator.InsertPages(2, other, 0, 0));
            Assert.Equal(1, manipulator.ReplacePages(new[] { 0 }, other));
            Assert.Equal(2, manipulator.RemovePages(3, 0));
            manipulator.AddCustomProperty("Batch", "0001");
            string saved = Path.Combine(dir, "saved.pdf");
            manipulator.SaveTo(saved);
            manipulator.Save();
            manipulator.ClosePDF();

            Assert.Equal(3, TestPdfs.PageCount(saved));
            // The opened file still reads as three pages once Save and ClosePDF have run.
            Assert.Equal(3, TestPdfs.PageCount(Path.Combine(dir, "in.pdf")));
            Assert.Contains("Page 1", TestPdfs.PageText(saved, 0));
            Assert.Contains("Page 3", TestPdfs.PageText(saved, 2));
            using (var document = PdfReader.Open(saved, PdfDocumentOpenMode.Import))
            {
                // The custom property lands in the document information dictionary under a PDF
                // name key, so it is looked up as /Batch; Import mode opens the file without
                // modifying it.
                Assert.Equal("0001", document.Info.Elements.GetString("/Batch"));
            }
        }

        // With bitmap pages only off, a page is imaged when it has an image; the cursor passes
        // the pages without one. The image's resolution (144 DPI on an A4 page here) sizes the bitmap.
        [Fact]
        public void GetNextCompositeImageWritesThePagesWithImages()
        {
            string dir = TestPdfs.Dir();
            IPDFManipulator manipulator = Open(TestPdfs.Make(Path.Combine(dir, "in.pdf"), "itL"));
            string bmp = Path.Combine(dir, "page.bmp");

            // Page 0 has PDFsharp's default size of 595 by 842 points and a 400 by 300 pixel image
            // drawn in a 200 by 150 point box. That makes 2 pixels per point, so the bitmap is 595
            // × 2 = 1190 by 842 × 2 = 1684 pixels.
            Assert.Equal(0, manipulator.GetNextCompositeImage(bmp, false));
            using (var image = new Bitmap(bmp))
            {
                Assert.Equal(1190, image.Width);
                Assert.Equal(1684, image.Height);
            }
            // Page 1 has text only and is passed over, so index 2 comes back. With 100 as the last
            // argument, the landscape page's 792 points give 792 / 72 × 100 = 1100 pixels of
            // width.
            Assert.Equal(2, manipulator.GetNextCompositeImage2(bmp, false, 100));
            using (var image = new Bitmap(bmp))
            {
                Assert.Equal(1100, image.Width);
            }
            // -1 comes back once no page with an image is left.
            Assert.Equal(-1, manipulator.GetNextCompositeImage(bmp, false));
        }

        [Fact]
        public void CopyTextsToFilePutsThePagesTextsOnTheOtherFilesPages()
        {
            string dir = TestPdfs.Dir();
            string target = TestPdfs.Make(Path.Combine(dir, "images.pdf"), "nn");
            IPDFManipulator manipulator = Open(TestPdfs.Make(Path.Combine(dir, "in.pdf"), "it"));

            // Each entry names the source page for the target page at that position: target page 0
            // gets page 1's text and target page 1 gets page 0's.
            manipulator.CopyTextsToFile(new[] { 1, 0 }, target, false);

            Assert.Equal(2, TestPdfs.PageCount(target));
            Assert.Contains("Page 2", TestPdfs.PageText(target, 0));
            Assert.Contains("Page 1", TestPdfs.PageText(target, 1));
        }

        [Fact]
        public void PdfAAndPdfUAAreReportedFromTheMetadataAndPdfUAImagesBecomeArtifacts()
        {
            string dir = TestPdfs.Dir();
            // The XMP declares PDF/A part 2 with conformance U and PDF/UA part 1, and the
            // properties asserted below are read from it.
            string path = TestPdfs.Make(Path.Combine(dir, "ua.pdf"), "ii", TestPdfs.Xmp("pdfaid:part=\"2\" pdfaid:conformance=\"U\" pdfuaid:part=\"1\""));
            IPDFManipulator manipulator = Open(path);

            Assert.True(manipulator.IsPDFA);
            Assert.Equal(2, manipulator.PDFAPart);
            Assert.Equal('U', manipulator.PDFAConformance);
            Assert.Equal(1, manipulator.PDFUAId);
            // The two image pages give 2, and the saved copy keeps both pages.
            Assert.Equal(2, manipulator.CheckAndFixPDFUA());
            manipulator.SaveTo(Path.Combine(dir, "fixed.pdf"));
            Assert.Equal(2, TestPdfs.PageCount(Path.Combine(dir, "fixed.pdf")));

            IPDFManipulator plain = Open(TestPdfs.Make(Path.Combine(dir, "plain.pdf"), "i"));
            Assert.False(plain.IsPDFA);
            Assert.Equal(0, plain.PDFUAId);
            // CheckAndFixPDFUA returns 0 when the document declares no PDF/UA part.
            Assert.Equal(0, plain.CheckAndFixPDFUA());
        }

        // The document isn't opened: OpenPDF still answers true, and the manipulator holds no page.
        [Fact]
        public void AMissingFileOrAPasswordProtectedOneOpensNoPage()
        {
            string dir = TestPdfs.Dir();
            // none.pdf is never created, yet Open's assertion that OpenPDF returned true still
            // holds.
            IPDFManipulator manipulator = Open(Path.Combine(dir, "none.pdf"));
            Assert.Equal(0, manipulator.PageCount);

            // With no password supplied, the locked file leaves the reused manipulator at 0 pages
            // too.
            Assert.True(manipulator.OpenPDF(TestPdfs.Make(Path.Combine(dir, "locked.pdf"), "it", userPassword: "secret")));
            Assert.Equal(0, manipulator.PageCount);
            // With no page held, SaveTo creates no file.
            manipulator.SaveTo(Path.Combine(dir, "out.pdf"));
            Assert.False(File.Exists(Path.Combine(dir, "out.pdf")));
        }
    }
}
