/*
 * Checks AdaptiveImage, which picks or scales images for the screen's DPI, on images built in
 * memory. Icon writes an .ico file with one solid-colour frame per size, and the test stores that
 * icon in a file-based resource set and reads it back through a ResourceManager. Png adds a pHYs
 * chunk to a plain PNG so that the image reports the DPI it was made for. A last test maps pixel
 * formats between System.Drawing and WPF media formats.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Resources;
using Autodesk.Windows.Forms;
using Autodesk.Windows.Interop;
using Xunit;
using MediaFormats = System.Windows.Media.PixelFormats;

// Mono's WinForms keeps to one thread.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AutodeskWindows.Tests
{
    public class AdaptiveImageTests
    {
        /// <summary>
        /// An .ico file with one solid 32-bit frame per size.
        /// </summary>
        static byte[] Icon(params (int size, Color color)[] frames)
        {
            // Each frame's bitmap data is built first, because the directory written ahead of it
            // needs every frame's length and offset.
            var images = new byte[frames.Length][];
            for (int i = 0; i < frames.Length; i++)
            {
                var (size, color) = frames[i];
                using (var image = new MemoryStream())
                using (var w = new BinaryWriter(image))
                {
                    // BITMAPINFOHEADER: the height counts the colour rows and the mask rows.
                    w.Write(40); w.Write(size); w.Write(size * 2); w.Write((short)1); w.Write((short)32);
                    // Zero bytes fill out the 40-byte header after the 16 bytes of size, width,
                    // height, planes and bit count.
                    w.Write(new byte[24]);
                    for (int p = 0; p < size * size; p++)
                        w.Write(new[] { color.B, color.G, color.R, (byte)255 });
                    // The AND mask is all zero, one bit per pixel with rows padded to 4 bytes: a
                    // 16-pixel frame takes 4 bytes a row, 64 in all.
                    w.Write(new byte[(size + 31) / 32 * 4 * size]);
                    w.Flush();
                    images[i] = image.ToArray();
                }
            }
            using (var file = new MemoryStream())
            using (var w = new BinaryWriter(file))
            {
                w.Write((short)0); w.Write((short)1); w.Write((short)frames.Length);
                // The data starts after the 6-byte file header and one 16-byte directory entry per
                // frame; with three frames the first image is at 54.
                int offset = 6 + 16 * frames.Length;
                for (int i = 0; i < frames.Length; i++)
                {
                    // Width and height are single bytes in the directory; the colour count and
                    // reserved byte are both 0.
                    w.Write((byte)frames[i].size); w.Write((byte)frames[i].size); w.Write((short)0);
                    w.Write((short)1); w.Write((short)32); w.Write(images[i].Length); w.Write(offset);
                    offset += images[i].Length;
                }
                foreach (var image in images)
                    w.Write(image);
                w.Flush();
                return file.ToArray();
            }
        }

        [Fact]
        public void IconResourceGivesTheFrameForTheScreen()
        {
            var dir = Path.Combine(Path.GetTempPath(), "adaptive-" + System.Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            using (var icon = new Icon(new MemoryStream(Icon((16, Color.Red), (32, Color.Lime), (48, Color.Blue)))))
            using (var writer = new ResourceWriter(Path.Combine(dir, "Images.resources")))
                writer.AddResource("App", icon);
            // Reads "Images.resources" from the folder the writer just filled.
            var resources = ResourceManager.CreateFileBasedResourceManager("Images", dir, null);

            using (var bitmap = AdaptiveImage.Bitmap(resources, "App"))
            {
                // The standard 32 pixel frame, at the 96 DPI screen that Xvfb gives.
                Assert.Equal(new Size(32, 32), bitmap.Size);
                // The centre pixel carries the colour of the frame that was picked, so lime means
                // the 32 pixel frame.
                Assert.Equal(Color.Lime.ToArgb(), bitmap.GetPixel(16, 16).ToArgb());
            }
            // Releases the resource set first so its file is no longer held when the folder is
            // deleted.
            resources.ReleaseAllResources();
            Directory.Delete(dir, true);
            // A null resource manager gives null rather than an exception.
            Assert.Null(AdaptiveImage.Bitmap(null, "App"));
        }

        /// <summary>
        /// A PNG whose pHYs chunk says it was made at <paramref name="dpi"/>.
        /// </summary>
        static byte[] Png(int size, int dpi)
        {
            byte[] plain;
            using (var source = new Bitmap(size, size))
            using (var png = new MemoryStream())
            {
                source.Save(png, ImageFormat.Png);
                plain = png.ToArray();
            }
            byte[] BigEndian(uint v) => new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v };
            // pHYs stores pixels per metre: 192 / 0.0254 is about 7559.06, stored as 7559.
            uint perMetre = (uint)System.Math.Round(dpi / 0.0254);
            // The chunk type, the same density for x and y, and unit byte 1 for metres; the CRC
            // runs over these bytes.
            var body = Encoding.ASCII.GetBytes("pHYs").Concat(BigEndian(perMetre)).Concat(BigEndian(perMetre)).Concat(new byte[] { 1 }).ToArray();
            uint crc = 0xFFFFFFFF;
            foreach (var b in body)
            {
                crc ^= b;
                for (int k = 0; k < 8; k++)
                    crc = (crc & 1) != 0 ? 0xEDB88320 ^ (crc >> 1) : crc >> 1;
            }
            // After the signature and the header chunk.
            return plain.Take(33).Concat(BigEndian(9)).Concat(body).Concat(BigEndian(~crc)).Concat(plain.Skip(33)).ToArray();
        }

        [Fact]
        public void ImageMadeForAHigherDpiIsScaledToTheScreen()
        {
            // Read back as 191.9986 DPI, which counts as 192: half the size at 96.
            using (var bitmap = AdaptiveImage.Bitmap(Png(32, 192)))
                Assert.Equal(new Size(16, 16), bitmap.Size);
        }

        [Fact]
        public void PixelFormatsMapBothWaysAndUnknownOnesGiveTheDefault()
        {
            // Bgra32 and Format32bppArgb share the BGRA byte layout; a format with no counterpart
            // gives Default one way and Undefined the other.
            Assert.Equal(MediaFormats.Bgra32, PixelFormat.Format32bppArgb.ToSWMPixelFormat());
            Assert.Equal(PixelFormat.Format24bppRgb, MediaFormats.Bgr24.ToSDPixelFormat());
            Assert.Equal(MediaFormats.Default, PixelFormat.Format16bppArgb1555.ToSWMPixelFormat());
            Assert.Equal(PixelFormat.Undefined, MediaFormats.Default.ToSDPixelFormat());
        }
    }
}
