// Stand-in for the image engine's classifier (VrsClassify), which can't be had here. Plain: it sorts the image
// it is given into the class BlackAndWhite, Gray or Color by the pixels that fit each best (sampled on a grid);
// the confidence is the share of those pixels in percent, and no class is named below the threshold.
using System.Drawing;

namespace Galtarix.Eclipse.Toolkit
{
	public class VrsClassify
	{
		public int classify(string imageFilename, int confidenceThreshold, out string profileName)
		{
			Bitmap bitmap;
			try
			{
				bitmap = new Bitmap(imageFilename);
			}
			catch (System.Exception e)
			{
				throw new ToolkitException(this, "The image {0} can't be read: {1}", imageFilename, e.Message);
			}
			int[] counts = new int[3];
			string[] classes = { "BlackAndWhite", "Gray", "Color" };
			using (bitmap)
			{
				int step = System.Math.Max(1, System.Math.Max(bitmap.Width, bitmap.Height) / 200);
				for (int y = 0; y < bitmap.Height; y += step)
					for (int x = 0; x < bitmap.Width; x += step)
					{
						Color c = bitmap.GetPixel(x, y);
						int spread = System.Math.Max(c.R, System.Math.Max(c.G, c.B)) - System.Math.Min(c.R, System.Math.Min(c.G, c.B));
						int level = (c.R + c.G + c.B) / 3;
						counts[spread > 32 ? 2 : (level < 32 || level > 223) ? 0 : 1]++;
					}
			}
			int best = 0;
			for (int i = 1; i < 3; i++)
				if (counts[i] > counts[best])
					best = i;
			int confidence = 100 * counts[best] / (counts[0] + counts[1] + counts[2]);
			profileName = confidence >= confidenceThreshold ? classes[best] : string.Empty;
			return confidence;
		}
	}
}
