/*
 * Opens an image file once through System.Drawing and copies its pixel size, resolution and sample
 * layout into read-only properties, releasing the image before the constructor returns.
 */
using System.Drawing;
using System.Drawing.Imaging;

namespace Galtarix.Eclipse.Toolkit.Pages
{
	/// <summary>
	/// The basic information of an image file: size in pixels, resolution and sample layout.
	/// </summary>
	public class ImageInfo
	{
		public ImageInfo(string path)
		{
			using (Image image = Image.FromFile(path))
			{
				Width = image.Width;
				Height = image.Height;
				HorizontalDPI = (int)image.HorizontalResolution;
				VerticalDPI = (int)image.VerticalResolution;
				PixelFormat format = image.PixelFormat;
				int bitsPerPixel = Image.GetPixelFormatSize(format);
				if ((format & PixelFormat.Indexed) != 0 || format == PixelFormat.Format16bppGrayScale)
					SamplesPerPixel = 1;
				else if (format == PixelFormat.Format24bppRgb || format == PixelFormat.Format48bppRgb
					|| format == PixelFormat.Format32bppRgb)
					SamplesPerPixel = 3;
				else
					SamplesPerPixel = 4;
				// 32bppRgb has an unused fourth byte, so 32 / 3 would give 10; it is set to 8
				// instead. Otherwise the bits are split evenly: 48bppRgb gives 48 / 3 = 16, and
				// 8bppIndexed gives 8 / 1 = 8.
				BitsPerSample = format == PixelFormat.Format32bppRgb ? 8 : bitsPerPixel / SamplesPerPixel;
			}
		}

		public int Width { get; private set; }
		public int Height { get; private set; }
		public int HorizontalDPI { get; private set; }
		public int VerticalDPI { get; private set; }
		public int BitsPerSample { get; private set; }
		public int SamplesPerPixel { get; private set; }
	}
}
