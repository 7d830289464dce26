// Stand-in for the image compression engine (Galtarix.Evrs, not in the project). Plain: the page
// image (a bitmap file in bytes, read by System.Drawing) becomes the only content of a one-page PDF of the image's size,
// written by PDFsharp (which stores it Flate-compressed); no MRC, JBIG2 or JPEG 2000 coding. With
// PdfA set, PDFsharp writes the PDF/A identification (part 1, conformance A) into the page's XMP
// metadata. The key handed to Init is kept and not checked.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Pdf;

namespace Galtarix.Evrs
{
    public class ImageCompressor
    {
        private string m_strKey;

        public void Init(string strLicenseKey)
        {
            m_strKey = strLicenseKey;
        }

        public byte[] ConvertImageStreamToCompressedPdfStream(byte[] imageBytes, CompressionSettings settings)
        {
            using (var input = new MemoryStream(imageBytes))
            using (var bitmap = new Bitmap(input))
            using (var png = new MemoryStream())
            {
                // PDFsharp reads PNG: the bitmap is handed on in that form, at its own size.
                bitmap.Save(png, ImageFormat.Png);
                png.Position = 0;
                // A bitmap that names no resolution (Mono writes none) counts as 96 DPI, as GDI+
                // reads it.
                double width = bitmap.Width * 72.0 / (bitmap.HorizontalResolution > 0 ? bitmap.HorizontalResolution : 96);
                double height = bitmap.Height * 72.0 / (bitmap.VerticalResolution > 0 ? bitmap.VerticalResolution : 96);
                using (XImage image = XImage.FromStream(png))
                using (var document = new PdfDocument())
                {
                    PdfPage page = document.AddPage();
                    page.Width = XUnit.FromPoint(width);
                    page.Height = XUnit.FromPoint(height);
                    using (XGraphics graphics = XGraphics.FromPdfPage(page))
                    {
                        graphics.DrawImage(image, 0, 0, width, height);
                    }
                    // Set once the page is drawn: PDFsharp's PDF/A mode wants tagged drawing.
                    if (settings.PdfA)
                    {
                        document.SetPdfA();
                    }
                    using (var output = new MemoryStream())
                    {
                        document.Save(output, false);
                        return output.ToArray();
                    }
                }
            }
        }
    }
}
