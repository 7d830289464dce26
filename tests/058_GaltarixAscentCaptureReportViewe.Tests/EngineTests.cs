/*
 * Starts the viewer in its own domain from a copy of the program folder that lacks the
 * CrystalDecisions assemblies, cancels the install media dialog and closes the window. The test
 * then checks that six reports failed to load, each naming the missing assembly. Skip(6) also
 * checks that the install prompt came after these failures, as the last box.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace ReportViewer.Tests
{
	public class EngineTests
	{
		[Fact]
		public void WithoutTheReportEngineEachReportFailsToLoadAndTheInstallMediaIsAskedFor()
		{
			Install.Database();
			// The program folder without the report engine's assembly; no setup on the server or a CD.
			string strBin = Path.Combine(Install.ServerPath, "NoEngine");
			Directory.CreateDirectory(strBin);
			foreach (string strFile in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Where(s => !Path.GetFileName(s).StartsWith("CrystalDecisions.")))
			{
				File.Copy(strFile, Path.Combine(strBin, Path.GetFileName(strFile)));
			}
			Viewer oViewer = Viewer.InOwnDomain(strBin)
				.Do("InsertInstallMediaForm", "cancel")
				.Do(null, "close");
			oViewer.Run();
			Assert.Equal(6, oViewer.Messages.Count(s => s.StartsWith("The report \"") && s.Contains("cannot be loaded.") && s.Contains("'CrystalDecisions.Windows.Forms")));
			Assert.Equal(new[] { "The report components are not installed. Install them now?" }, oViewer.Messages.Skip(6));
		}
	}
}
