// Stand-in for the image engine's command interface (VrsCmd), which can't be had here. Plain: it keeps the
// settings bag that KAS.dll's stand-in fills, writes each output image from its input image (in the format
// that the output's extension names), reports the profile file it was handed, and logs each sheet with the
// licence level and DSO flag from the bag to VrsCmd.log in the current directory. No image enhancement is done.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

namespace Galtarix.Eclipse.Toolkit
{
	public class VrsCmd
	{
		[DllImport("KAS.dll")] static extern IntPtr KAS_CreateBag();
		[DllImport("KAS.dll")] static extern void KAS_DestroyBag(IntPtr bag);
		[DllImport("KAS.dll")] static extern int KAS_GetSettingDword(IntPtr bag, string name, string attribute, out int value);

		private string m_id;
		private StreamWriter m_log;
		private IntPtr m_bag = IntPtr.Zero;

		public void Init(string id, string auth)
		{
			m_id = id;
		}

		public void OpenVrs()
		{
			m_bag = KAS_CreateBag();
			m_log = new StreamWriter("VrsCmd.log", true) { AutoFlush = true };
			Log("opened");
		}

		public IntPtr GetGlobalBag()
		{
			return m_bag;
		}

		public void ProcessSheet(string vrsCmdString, string profilePath, string inputFront, string inputBack,
			string outputFront, string outputBack, int scanResultFront, int scanResultBack,
			out string profileName, out int confidence)
		{
			WriteOutput(inputFront, outputFront);
			WriteOutput(inputBack, outputBack);
			bool profileFound = File.Exists(profilePath);
			profileName = profileFound ? Path.GetFileNameWithoutExtension(profilePath) : string.Empty;
			confidence = profileFound ? 100 : 0;
			Log(string.Format("sheet {0} {1} -> {2} {3}, scan results {4} {5}, profile '{6}', level {7}, DSO {8}, command '{9}'",
				inputFront, inputBack, outputFront, outputBack, scanResultFront, scanResultBack, profileName,
				Setting("VRS.Master.Image.L.Level"), Setting("The.DSO.Flag"), vrsCmdString));
		}

		public void Term()
		{
			if (m_log == null)
				return;
			Log("closed");
			m_log.Close();
			m_log = null;
			KAS_DestroyBag(m_bag);
			m_bag = IntPtr.Zero;
		}

		private static void WriteOutput(string input, string output)
		{
			if (input == null || output == null)
				return;
			using (Image image = Image.FromFile(input))
			using (Bitmap copy = new Bitmap(image))	// libgdiplus can't write every read format, e.g. 1 bit to TIFF
			{
				copy.SetResolution(image.HorizontalResolution, image.VerticalResolution);
				copy.Save(output, FormatOf(output));
			}
		}

		private static ImageFormat FormatOf(string path)
		{
			switch (Path.GetExtension(path).ToLowerInvariant())
			{
				case ".png": return ImageFormat.Png;
				case ".bmp": return ImageFormat.Bmp;
				case ".jpg": case ".jpeg": return ImageFormat.Jpeg;
				default: return ImageFormat.Tiff;
			}
		}

		private string Setting(string name)
		{
			int value;
			return KAS_GetSettingDword(m_bag, name, "Attribute.Value", out value) == 0 ? value.ToString() : "unset";
		}

		private void Log(string text)
		{
			m_log.WriteLine("{0:s} {1}: {2}", DateTime.Now, m_id, text);
		}
	}
}
