/*
 * Builds small PDFs for the tests with PDFsharp and reads them back with PdfPig, a second library,
 * so checks don't rest on the writer's own parser. Make lays out each page from one letter of a
 * pattern, numbering texts from 1. It can encrypt the file, or append XMP metadata afterwards
 * through AddMetadata, which patches the saved bytes as an incremental update. The static
 * constructor installs the font resolver before any font is created, so the XFont in Make can
 * resolve. Dir gives each test its own new folder under the system temp path, so files of
 * different tests never collide.
 */
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Security;

namespace Galtarix.PDFCompression.Tests
{
    // PDFs made for the tests with PDFsharp: pages with a text line, and on some a photo-like
    // image (noise, which doesn't compress) drawn at 144 DPI.
    internal static class TestPdfs
    {
        static TestPdfs()
        {
            PdfSharp.Fonts.GlobalFontSettings.FontResolver = new FontResolver();
        }

        // The text's font: DejaVu Sans from Debian's fonts.
        private class FontResolver : PdfSharp.Fonts.IFontResolver
        {
            /// <summary>
            /// Every family, bold and italic request maps to one face name, so the "Arial" asked
            /// for in Make is drawn with this single font.
            /// </summary>
            public PdfSharp.Fonts.FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic) => new PdfSharp.Fonts.FontResolverInfo("DejaVuSans");

            /// <summary>
            /// faceName is ignored: the one TrueType file is read from disk on each call, so the
            /// tests need it installed there.
            /// </summary>
            public byte[] GetFont(string faceName) => File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf");
        }

        public static string Dir()
        {
            // A new GUID in N format (32 hex digits, no dashes) makes the folder name unique per
            // call; nothing here deletes the folder.
            string dir = Path.Combine(Path.GetTempPath(), "p054-" + System.Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        // pages: "i" a page with an image and a text, "t" a page with text only, "n" a page with an
        // image only, "L" a landscape page with an image and a text. xmp: the document's XMP metadata, or null.
        public static string Make(string path, string pages, string xmp = null, string userPassword = null)
        {
            using (var document = new PdfDocument())
            {
                // n is the 1-based page number and is counted for every kind, so a page of kind
                // 'n' still uses up a number: for "nit" the texts read Page 2 and Page 3.
                int n = 0;
                foreach (char kind in pages)
                {
                    PdfPage page = document.AddPage();
                    // 792 by 612 points is a landscape page; the other kinds keep PDFsharp's
                    // default page size.
                    if (kind == 'L')
                    {
                        page.Width = XUnit.FromPoint(792);
                        page.Height = XUnit.FromPoint(612);
                    }
                    using (XGraphics g = XGraphics.FromPdfPage(page))
                    {
                        n++;
                        if (kind != 'n')
                        {
                            g.DrawString("Page " + n, new XFont("Arial", 20), XBrushes.Black, 72, 72);
                        }
                        if (kind != 't')
                        {
                            // Seeding with the page number gives each page different but
                            // reproducible noise. Drawing 400 by 300 pixels into 200 by 150 points
                            // gives 2 pixels per point, i.e. 144 DPI.
                            using (XImage image = XImage.FromStream(new MemoryStream(NoiseBmp(400, 300, n))))
                            {
                                g.DrawImage(image, 72, 100, 200, 150);
                            }
                        }
                    }
                }
                // Setting the user password before Save makes PDFsharp encrypt the file, so
                // opening it needs that password.
                if (userPassword != null)
                {
                    document.SecuritySettings.UserPassword = userPassword;
                }
                document.Save(path);
            }
            // The metadata goes in only after the using block has saved and closed the file, since
            // AddMetadata edits the bytes on disk.
            if (xmp != null)
            {
                AddMetadata(path, xmp);
            }
            return path;
        }

        // PDFsharp writes XMP of its own when it saves: the document's XMP is added after, as an
        // update of the file that points the catalog at it.
        private static void AddMetadata(string path, string xmp)
        {
            // Latin-1 maps each byte to one char and back, so string lengths equal byte offsets
            // and binary streams survive the round trip unchanged.
            var latin1 = System.Text.Encoding.GetEncoding(28591);
            string text = latin1.GetString(File.ReadAllBytes(path));
            // Group 1 is the catalog's object number and group 2 its dictionary. The dictionary
            // must open on the same line as /Type /Catalog, since [^\n] allows no line break
            // before it.
            var catalog = Regex.Match(text, @"\n(\d+) 0 obj\s*(<<[^\n]*?/Type\s*/Catalog.*?>>)\s*endobj", RegexOptions.Singleline);
            // The trailer's /Size is the next unused object number, which becomes the metadata
            // stream's number.
            int size = int.Parse(Regex.Match(text, @"/Size (\d+)").Groups[1].Value);
            // The old cross-reference offset becomes /Prev, chaining the update to the original
            // table.
            string startxref = Regex.Match(text, @"startxref\s+(\d+)").Groups[1].Value;
            // Any /Metadata reference PDFsharp wrote is dropped first, so the catalog ends up with
            // exactly one.
            string root = Regex.Replace(catalog.Groups[2].Value, @"/Metadata\s*\d+ 0 R", "");
            // The last two chars, the closing >>, are cut so the reference goes inside the
            // dictionary: with /Size 9, "<</Type/Catalog/Pages 1 0 R>>" becomes
            // "<</Type/Catalog/Pages 1 0 R/Metadata 9 0 R>>".
            root = root.Substring(0, root.Length - 2) + "/Metadata " + size + " 0 R>>";
            var update = new StringBuilder("\n");
            // Each offset is taken just before its object is appended, so the metadata object
            // starts after the original bytes plus the one leading newline.
            int metaOffset = text.Length + update.Length;
            // /Length counts chars, which equals the bytes written only while the XMP stays within
            // Latin-1.
            update.Append(size + " 0 obj\n<</Type/Metadata/Subtype/XML/Length " + xmp.Length + ">>\nstream\n" + xmp + "\nendstream\nendobj\n");
            int rootOffset = text.Length + update.Length;
            // The catalog is rewritten under its old object number, so through the update's xref
            // this definition replaces the old one.
            update.Append(catalog.Groups[1].Value + " 0 obj\n" + root + "\nendobj\n");
            int xref = text.Length + update.Length;
            // The table has two subsections of one entry each. Every entry is a 10-digit offset,
            // generation 00000 and n, and the space before the newline pads it to 20 bytes.
            update.Append("xref\n" + catalog.Groups[1].Value + " 1\n" + rootOffset.ToString("D10") + " 00000 n \n" + size + " 1\n" + metaOffset.ToString("D10") + " 00000 n \n");
            // /Size grows by one for the single new object, and startxref points at the xref just
            // appended.
            update.Append("trailer\n<</Size " + (size + 1) + "/Root " + catalog.Groups[1].Value + " 0 R/Prev " + startxref + ">>\nstartxref\n" + xref + "\n%%EOF\n");
            // Appending leaves every original byte and offset where it was.
            File.AppendAllText(path, update.ToString(), latin1);
        }

        /// <summary>
        /// properties is inserted verbatim as attributes of one rdf:Description that declares the
        /// pdfaid and pdfuaid prefixes, so it must be attribute text such as pdfaid:part="2".
        /// </summary>
        public static string Xmp(string properties)
        {
            return "<?xpacket begin=\"\" id=\"W5M0MpCehiHzreSzNTczkc9d\"?><x:xmpmeta xmlns:x=\"adobe:ns:meta/\"><rdf:RDF xmlns:rdf=\"http://www.w3.org/1999/02/22-rdf-syntax-ns#\">"
                + "<rdf:Description rdf:about=\"\" xmlns:pdfaid=\"http://www.aiim.org/pdfa/ns/id/\" xmlns:pdfuaid=\"http://www.aiim.org/pdfua/ns/id/\" " + properties + "/>"
                + "</rdf:RDF></x:xmpmeta><?xpacket end=\"w\"?>";
        }

        private static byte[] NoiseBmp(int width, int height, int seed)
        {
            var random = new System.Random(seed);
            // Rows carry no padding, so width × 3 must be a multiple of 4 as BMP rows require; 400
            // × 3 = 1200 is.
            int stride = width * 3;
            // 54 header bytes, a 14-byte file header plus a 40-byte info header, come before the
            // pixels: 54 + 1200 × 300 = 360054 bytes for 400 by 300.
            var bmp = new byte[54 + stride * height];
            bmp[0] = (byte)'B'; bmp[1] = (byte)'M';
            // The file size goes at offset 2, the pixel data offset at 10 and the info header size
            // at 14.
            System.BitConverter.GetBytes(bmp.Length).CopyTo(bmp, 2);
            System.BitConverter.GetBytes(54).CopyTo(bmp, 10);
            System.BitConverter.GetBytes(40).CopyTo(bmp, 14);
            System.BitConverter.GetBytes(width).CopyTo(bmp, 18);
            // A positive height stores rows bottom-up; 1 plane and 24 bits per pixel follow at
            // offsets 26 and 28.
            System.BitConverter.GetBytes(height).CopyTo(bmp, 22);
            System.BitConverter.GetBytes((short)1).CopyTo(bmp, 26);
            System.BitConverter.GetBytes((short)24).CopyTo(bmp, 28);
            System.BitConverter.GetBytes(2835).CopyTo(bmp, 38);
            System.BitConverter.GetBytes(2835).CopyTo(bmp, 42);
            // Random bytes for every pixel keep the image from compressing.
            for (int i = 54; i < bmp.Length; i++) bmp[i] = (byte)random.Next(256);
            return bmp;
        }

        public static int PageCount(string path)
        {
            using (var document = UglyToad.PdfPig.PdfDocument.Open(path))
            {
                return document.NumberOfPages;
            }
        }

        public static string PageText(string path, int page)
        {
            using (var document = UglyToad.PdfPig.PdfDocument.Open(path))
            {
                // PdfPig numbers pages from 1, so the 0-based index is shifted by one.
                return document.GetPage(page + 1).Text;
            }
        }

        /// <summary>
        /// Counts pages the same way for a PDF held in memory.
        /// </summary>
        public static int PageCount(byte[] bytes)
        {
            using (var document = UglyToad.PdfPig.PdfDocument.Open(bytes))
            {
                return document.NumberOfPages;
            }
        }
    }
}
