/*
 * Exercises the about box and the splash screen against the test installation: the text the about
 * box shows, which image each form picks, and that the splash closes itself after a delay. The
 * constructor empties the OEM folder and clears the SplashScreen setting, so each test starts from
 * the designer images. Tests then add BMP files through Install.Image, one image source at a time,
 * to show which source wins. Modal forms are driven through Install.Show, which runs the checks on
 * the UI thread once the form is shown, and Install.Find looks controls up by name.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Xunit;

namespace Galtarix.AscentCapture.UserInterface.Tests
{
	public class AboutAndSplashTests
	{
		public AboutAndSplashTests()
		{
			// Runs Install's static constructor, which creates the folders and registry settings
			// before Oem is read.
			Install.Ensure();
			foreach (string strFile in Directory.GetFiles(Install.Oem))
				File.Delete(strFile);
			AscentInfo.SetRegistrySetting("SplashScreen", "");
		}

		[Fact]
		public void AboutBoxShowsVersionCopyrightAndTheOemImageWhenPresent()
		{
			// The expected version comes from the library file beside the tests, so the assertion
			// follows whichever build is loaded.
			string strVersion = FileVersionInfo.GetVersionInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ACUI.dll")).ProductVersion;
			Size oDesignerPicture;
			// A first about box, opened with no OEM image, records the designer picture size for
			// the final comparison.
			using (AboutBoxForm oAbout = new AboutBoxForm(135302))
				oDesignerPicture = Install.Find<PictureBox>(oAbout, "ctlPictureBox").Image.Size;

			Install.Image(Path.Combine(Install.Oem, "About.bmp"), 40, 30);
			using (AboutBoxForm oAbout = new AboutBoxForm(135302))
			{
				string strTexts = null;
				Size oPicture = Size.Empty;
				// The ready condition is always true, so the action runs on the first timer tick
				// after Shown.
				DialogResult eResult = Install.Show(oAbout, oAbout.ShowDialog, () => true, () =>
				{
					strTexts = oAbout.Text + "|" + Install.Find<Label>(oAbout, "lblAscentCapture").Text + "|"
						+ Install.Find<Label>(oAbout, "lblVersion").Text + "|" + Install.Find<Label>(oAbout, "lblCopyright").Text;
					oPicture = Install.Find<PictureBox>(oAbout, "ctlPictureBox").Image.Size;
					Install.Find<Button>(oAbout, "cmdOK").PerformClick();
				});

				string strProduct = DorvolinResourceManager.ReplaceProductTokens("{ProductName}");
				Assert.Equal(DialogResult.OK, eResult);
				Assert.Equal("About " + strProduct + "|" + strProduct + "|Version " + strVersion + "|Copyright (c) 1994-" + DateTime.Now.Year, strTexts);
				Assert.Equal(new Size(40, 30), oPicture);
				// This keeps the size check meaningful even if the designer picture were itself 40
				// by 30.
				Assert.NotEqual(oPicture, oDesignerPicture);
			}
		}

		[Fact]
		public void SplashShowsAndClosesItselfAfterTheDelay()
		{
			using (SplashForm oSplash = new SplashForm())
			{
				bool bClosed = false;
				oSplash.FormClosed += (s, e) => bClosed = true;
				oSplash.AutoCloseDelay = 500;
				Stopwatch oWatch = Stopwatch.StartNew();
				oSplash.Show();
				Assert.True(oSplash.Visible);
				// DoEvents pumps messages so the form's own timer can fire on this thread; the 10
				// second cap keeps a splash that never closes from hanging the run.
				while (!bClosed && oWatch.ElapsedMilliseconds < 10000)
					Application.DoEvents();

				Assert.True(bClosed);
				// The lower bound sits 50 ms below the 500 ms delay as slack for timer
				// granularity.
				Assert.InRange(oWatch.ElapsedMilliseconds, 450, 10000);
			}
		}

		[Fact]
		public void SplashImageComesFromTheSettingElseOemElseTheEmbeddedStandardImage()
		{
			Size oEmbedded;
			using (SplashForm oSplash = new SplashForm())
				oEmbedded = Picture(oSplash);
			Assert.Equal(new Size(367, 367), oEmbedded);

			// The licence server refuses feature 15, so an OEM enterprise image is never chosen.
			Install.Image(Path.Combine(Install.Oem, "SplashEnterprise.bmp"), 90, 60);
			using (SplashForm oSplash = new SplashForm())
				Assert.Equal(oEmbedded, Picture(oSplash));

			// An OEM Splash.bmp takes precedence over the embedded image.
			Install.Image(Path.Combine(Install.Oem, "Splash.bmp"), 80, 50);
			using (SplashForm oSplash = new SplashForm())
				Assert.Equal(new Size(80, 50), Picture(oSplash));

			// The setting's file takes precedence over the OEM Splash.bmp, which is still present.
			AscentInfo.SetRegistrySetting("SplashScreen", Install.Image(Path.Combine(Install.Root, "Custom.bmp"), 120, 70));
			using (SplashForm oSplash = new SplashForm())
				Assert.Equal(new Size(120, 70), Picture(oSplash));

			// A setting that names no file leaves the designer image.
			AscentInfo.SetRegistrySetting("SplashScreen", Path.Combine(Install.Root, "Missing.bmp"));
			// The embedded size is expected even though OEM Splash.bmp still exists, so a setting
			// that names a missing file does not fall back to the OEM image.
			using (SplashForm oSplash = new SplashForm())
				Assert.Equal(oEmbedded, Picture(oSplash));
		}

		private static Size Picture(SplashForm oSplash)
		{
			// The splash names its picture box "ctrlPictureBox", unlike the about box's
			// "ctlPictureBox".
			return Install.Find<PictureBox>(oSplash, "ctrlPictureBox").Image.Size;
		}
	}
}
