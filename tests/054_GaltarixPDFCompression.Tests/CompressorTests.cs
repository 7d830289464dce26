/*
 * Tests a PDF compressor through its interface. NewCompressor creates a compressor and initializes
 * it on a fresh folder, a settings object is created from it and adjusted, and CompressPDF returns
 * how many pages it compressed. TestPdfs builds input files from a code string and counts the
 * pages of the output. Each test checks the returned count, the output's page count and, where
 * relevant, the files left in the folder. The cases cover an excluded page, a result that is not
 * smaller, PDF/A input, the library's own compression and a missing input file.
 */
using System.IO;
using Xunit;

namespace Galtarix.PDFCompression.Tests
{
    // The compressor as a PDF module creates and calls it (through its COM interfaces), on PDFs
    // made for the purpose, over the native PDF library's stand-in and the image engine's.
    public class CompressorTests
    {
        private static IPDFCompressor NewCompressor(string dir)
        {
            IPDFCompressor compressor = new PDFCompressor();
            // Initialize gets the test's folder before any compression call.
            compressor.Initialize(dir);
            return compressor;
        }

        [Fact]
        public void CompressPdfFileToFileCompressesThePagesWithImagesButTheExcludedOne()
        {
            string dir = TestPdfs.Dir();
            string src = TestPdfs.Make(Path.Combine(dir, "in.pdf"), "itii");
            string dest = Path.Combine(dir, "out.pdf");
            IPDFCompressor compressor = NewCompressor(dir);
            IPDFCompressionSettings settings = compressor.CreatePDFCompressionSettings();
            // Excluding page 3 leaves two of the four pages compressed, and the output still has
            // all four pages.
            settings.ExcludePages = new[] { 3 };

            int pages = compressor.CompressPDF(src, dest, settings);

            Assert.Equal(2, pages);
            Assert.Equal(4, TestPdfs.PageCount(dest));
            // The output is smaller than the input and no error message remains. Only in.pdf and
            // out.pdf are left in the folder, so no intermediate PDF is kept there.
            Assert.True(new FileInfo(dest).Length < new FileInfo(src).Length);
            Assert.Equal("", compressor.GetLastErrorMessage());
            Assert.Equal(2, Directory.GetFiles(dir, "*.pdf").Length);
        }

        [Fact]
        public void CompressPdfStreamToStreamReturnsZeroWhenTheResultIsNotSmaller()
        {
            string dir = TestPdfs.Dir();
            // The destination stream already holds the original bytes. When compression does not
            // make the file smaller, CompressPDF returns 0 and the destination still reads as a
            // two-page PDF.
            byte[] bytes = File.ReadAllBytes(TestPdfs.Make(Path.Combine(dir, "in.pdf"), "ii"));
            var src = new MemoryStream(bytes);
            var dest = new MemoryStream();
            dest.Write(bytes, 0, bytes.Length);
            IPDFCompressor compressor = NewCompressor(dir);

            int pages = compressor.CompressPDF(src, dest, compressor.CreatePDFCompressionSettings());

            Assert.Equal(0, pages);
            Assert.Equal(2, TestPdfs.PageCount(dest.ToArray()));
        }

        // A PDF/A-1b document's pages, landscape and portrait, are compressed as PDF/A: each
        // compressed page kept in the intermediate folder says so in its metadata; with the
        // conversion off the document is saved as it is.
        [Fact]
        public void CompressPdfOfAPdfADocumentCompressesEachPageAsPdfA()
        {
            string dir = TestPdfs.Dir();
            // The XMP packet declares PDF/A part 1 with conformance B, which marks the source as
            // PDF/A-1b.
            string src = TestPdfs.Make(Path.Combine(dir, "in.pdf"), "Li", TestPdfs.Xmp("pdfaid:part=\"1\" pdfaid:conformance=\"B\""));
            string dest = Path.Combine(dir, "out.pdf");
            string pagesDir = Directory.CreateDirectory(Path.Combine(dir, "pages")).FullName;
            IPDFCompressor compressor = NewCompressor(dir);
            IPDFCompressionSettings settings = compressor.CreatePDFCompressionSettings();
            // Saving compressed pages into pagesDir is what produces the per-page *_compressed.pdf
            // files checked below.
            settings.SaveCompressedPages = true;
            settings.IntermediateDataFolderPath = pagesDir;

            Assert.Equal(2, compressor.CompressPDF(src, dest, settings));

            Assert.Equal(2, TestPdfs.PageCount(dest));
            string[] pages = Directory.GetFiles(pagesDir, "*_compressed.pdf");
            Assert.Equal(2, pages.Length);
            foreach (string page in pages)
            {
                Assert.Contains("pdfaid:part", File.ReadAllText(page));
            }

            // The save settings are a separate object from the compression settings and are passed
            // as a fourth argument. With PDFAConversion off, two pages are still compressed and
            // the output has two pages.
            IPDFSaveSettings saveSettings = compressor.CreatePDFSaveSettings();
            saveSettings.PDFAConversion = false;
            Assert.Equal(2, compressor.CompressPDF(src, dest, compressor.CreatePDFCompressionSettings(), saveSettings));
            Assert.Equal(2, TestPdfs.PageCount(dest));
        }

        // The PDF library's own compression replaces the page pass: no page is counted.
        [Fact]
        public void CompressPdfWithTheLibrarysCompressionOptimizesTheWholeFile()
        {
            string dir = TestPdfs.Dir();
            IPDFCompressor compressor = NewCompressor(dir);
            IPDFCompressionSettings settings = compressor.CreatePDFCompressionSettings();
            settings.EnableDLCompression = true;

            // Two-page input: the call returns 0 and the output keeps both pages.
            Assert.Equal(0, compressor.CompressPDF(TestPdfs.Make(Path.Combine(dir, "in.pdf"), "it"), Path.Combine(dir, "out.pdf"), settings));
            Assert.Equal(2, TestPdfs.PageCount(Path.Combine(dir, "out.pdf")));
        }

        [Fact]
        public void CompressPdfOfAMissingFileFailsAndKeepsTheMessage()
        {
            string dir = TestPdfs.Dir();
            IPDFCompressor compressor = NewCompressor(dir);

            // A missing source throws FileNotFoundException. The message naming the file stays
            // available from GetLastErrorMessage, and no output file is created.
            Assert.Throws<FileNotFoundException>(() => compressor.CompressPDF(Path.Combine(dir, "none.pdf"), Path.Combine(dir, "out.pdf"), compressor.CreatePDFCompressionSettings()));

            Assert.Contains("none.pdf", compressor.GetLastErrorMessage());
            Assert.False(File.Exists(Path.Combine(dir, "out.pdf")));
        }
    }
}
