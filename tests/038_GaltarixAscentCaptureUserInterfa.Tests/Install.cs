using System;
using System.Drawing;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Galtarix.RENLETEC.Configuration;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Galtarix.AscentCapture.UserInterface.Tests
{
	/// <summary>
	/// A test installation: server and program folders, the registry settings that point at them,
	/// and a licence server entry in ACConfig on a free local port where nothing listens.
	/// </summary>
	static class Install
	{
		public static readonly string Root = Path.Combine(Path.GetTempPath(), "038_GaltarixAscentCaptureUserInterfa.Tests");
		public static readonly string Server = Path.Combine(Root, "Server");
		public static readonly string Exe = Path.Combine(Root, "Bin");
		public static readonly string Oem = Path.Combine(Exe, "OEM");
		public static readonly string Versions = Path.Combine(Server, "Customization Deployment", "Logs", "Versions");

		static Install()
		{
			if (Directory.Exists(Root))
				Directory.Delete(Root, true);
			Directory.CreateDirectory(Versions);
			Directory.CreateDirectory(Oem);
			Directory.CreateDirectory(Path.Combine(Server, "Config"));
			TcpListener oListener = new TcpListener(IPAddress.Loopback, 0);
			oListener.Start();
			int nPort = ((IPEndPoint)oListener.LocalEndpoint).Port;
			oListener.Stop();
			File.WriteAllText(Path.Combine(Server, "Config", "ACConfig.xml"), string.Format(
				"<ACConfig><Services><Licensing><Service Host=\"127.0.0.1\" WcfPort=\"{0}\" /></Licensing></Services></ACConfig>", nPort));
			AscentInfo.SetRegistrySetting("ServerPath", Server);
			AscentInfo.SetRegistrySetting("ExePath", Exe);
			AscentInfo.SetRegistrySetting("SplashScreen", "");
		}

		public static void Ensure()
		{
		}

		/// <summary>A blank image of the given size, saved as a file.</summary>
		public static string Image(string strPath, int nWidth, int nHeight)
		{
			using (Bitmap oBitmap = new Bitmap(nWidth, nHeight))
				oBitmap.Save(strPath, System.Drawing.Imaging.ImageFormat.Bmp);
			return strPath;
		}

		public static T Find<T>(Control oParent, string strName) where T : class
		{
			return oParent.Controls.Find(strName, true)[0] as T;
		}

		/// <summary>
		/// Shows the dialog with its own call and, once the condition holds, runs the action on the
		/// dialog's thread (the action closes it). A failure in the action, or a condition that
		/// does not hold within 20 seconds, closes the dialog and fails the test.
		/// </summary>
		public static DialogResult Show(Form oForm, Func<DialogResult> oShow, Func<bool> oReady, Action oAction)
		{
			Exception oError = null;
			DateTime dtmGiveUp = DateTime.Now.AddSeconds(20);
			Timer oTimer = new Timer { Interval = 50 };
			oTimer.Tick += (s, e) =>
			{
				bool bReady = oReady();
				if (!bReady && DateTime.Now < dtmGiveUp)
					return;
				oTimer.Stop();
				try
				{
					if (!bReady)
						throw new TimeoutException("The dialog did not get ready.");
					oAction();
				}
				catch (Exception oException)
				{
					oError = oException;
					oForm.Close();
				}
			};
			oForm.Shown += (s, e) => oTimer.Start();
			DialogResult eResult = oShow();
			oTimer.Dispose();
			if (oError != null)
				System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(oError).Throw();
			return eResult;
		}
	}
}
