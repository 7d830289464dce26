using System;
using System.Diagnostics;
using System.IO;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Galtarix.KHelpFinder;
using Xunit;

namespace Galtarix.AscentCapture.UserInterface.Tests
{
	public class DialogTests
	{
		[Fact]
		public void HelpOpensTheProgramsHelpFileAtTheTopicInMonosHelpViewer()
		{
			Install.Ensure();
			string strViewer = Path.Combine(Install.Root, "viewer.sh"), strShown = Path.Combine(Install.Root, "viewer.txt");
			// The script writes its arguments to a temporary file and then moves it into place, so
			// the polling loop never reads a half-written result.
			File.WriteAllText(strViewer, "#!/bin/sh\necho \"$@\" > \"$0.tmp\" && mv \"$0.tmp\" \"" + strShown + "\"\n");
			Process.Start("chmod", "+x \"" + strViewer + "\"").WaitForExit();
			// An empty help file beside Program.exe is enough for the lookup to find one.
			File.WriteAllText(Path.Combine(Install.Exe, "Program.chm"), "");
			// The old result is removed so the poll waits for this run's output.
			File.Delete(strShown);
			Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", strViewer);

			new KChmHlpClass().ShowHelp(Path.Combine(Install.Exe, "Program.exe"), 135316);
			// Polls at most 100 times at 100 ms, about 10 seconds.
			for (int i = 0; i < 100 && !File.Exists(strShown); i++)
				Thread.Sleep(100);
			// The viewer is expected to get the help file path, then "::/", then the topic number.
			Assert.Equal(Path.Combine(Install.Exe, "Program.chm") + "::/135316", File.ReadAllText(strShown).Trim());
		}

		[Fact]
		public void WaitDialogRunsTheWorkOnItsThreadShowsProgressAndClosesWhenItEnds()
		{
			using (WaitForm oWait = new WaitForm())
			{
				// An empty handler is enough to make the Cancel button appear; the test without a
				// handler shows it hidden.
				oWait.CancelEvent += (s, e) => { };
				oWait.MaxValue = 4;
				int nUiThread = Thread.CurrentThread.ManagedThreadId, nWorkThread = 0, nShownValue = -1;
				bool bCancelShown = false;
				ProgressBar oBar = Install.Find<ProgressBar>(oWait, "prgWaitProgress");
				ManualResetEvent oHalfway = new ManualResetEvent(false);
				// The button counts as shown when its bottom edge lies inside the client area.
				oWait.Shown += (s, e) => bCancelShown = Install.Find<Button>(oWait, "cmdCancel").Bottom <= oWait.ClientSize.Height;
				oWait.ShowDialog(null, () =>
				{
					nWorkThread = Thread.CurrentThread.ManagedThreadId;
					for (int i = 1; i <= 2; i++)
					{
						Thread.Sleep(200);
						// Invoke marshals each update to the UI thread, reporting 1 and then 2.
						oWait.Invoke(new WaitForm.UpdateProgressEventHandler(oWait.OnUpdateProgress), i);
					}
					// The bar is read on the UI thread after both updates, so it must read 2.
					oWait.Invoke(new Action(() => nShownValue = oBar.Value));
					Thread.Sleep(200);
				});

				Assert.False(oWait.Visible);
				Assert.NotEqual(nUiThread, nWorkThread);
				Assert.Equal(2, nShownValue);
				// Only 2 of 4 steps were reported, yet CurrentValue is 4, so finishing the work
				// sets the value to MaxValue.
				Assert.Equal(4, oWait.CurrentValue);
				Assert.True(bCancelShown);
				// Three 200 ms sleeps make about 600 ms, above the 500 ms lower bound.
				Assert.InRange(oWait.ElapsedTime.TotalMilliseconds, 500, 20000);
			}
		}

		[Fact]
		public void WaitDialogCancelledStaysOpenUntilTheWorkEnds()
		{
			using (WaitForm oWait = new WaitForm())
			{
				ManualResetEvent oCancelled = new ManualResetEvent(false);
				bool bWorkEnded = false, bCancelInProgressShown = false;
				oWait.CancelEvent += (s, e) => oCancelled.Set();
				oWait.Shown += (s, e) =>
				{
					// Cancel is pressed as soon as the dialog shows, long before the work ends.
					Install.Find<Button>(oWait, "cmdCancel").PerformClick();
					bCancelInProgressShown = Install.Find<Label>(oWait, "lblCancelInProgress").Visible;
				};
				oWait.ShowDialog(null, () =>
				{
					// The work waits for the cancel event for at most 10 seconds, then runs 300 ms
					// longer; bWorkEnded being true shows ShowDialog returned only after that.
					oCancelled.WaitOne(10000);
					Thread.Sleep(300);
					bWorkEnded = true;
				});
				Assert.True(bWorkEnded);
				Assert.True(bCancelInProgressShown);
			}
		}

		[Fact]
		public void WaitDialogWithoutACancelHandlerShowsTheTimeButNoCancel()
		{
			using (WaitForm oWait = new WaitForm())
			{
				oWait.ShowTiming = true;
				string strShown = null;
				// "True|False" means the time label fits inside the client area while the Cancel
				// button's top is at or below its bottom edge, out of view.
				oWait.Shown += (s, e) => strShown = (Install.Find<Label>(oWait, "lblTime").Bottom <= oWait.ClientSize.Height) + "|"
					+ (Install.Find<Button>(oWait, "cmdCancel").Top < oWait.ClientSize.Height);
				oWait.ShowDialog(null, () => Thread.Sleep(300));
				Assert.Equal("True|False", strShown);
			}
		}

		[Fact]
		public void InsertMediaDialogShowsTitleAndMessageAndRetryClosesIt()
		{
			using (InsertInstallMediaForm oDialog = new InsertInstallMediaForm("Insert Disk 2", "Insert the second installation disk."))
			{
				string strShown = null;
				DialogResult eResult = Install.Show(oDialog, oDialog.ShowDialog, () => true, () =>
				{
					Label oMessage = Install.Find<Label>(oDialog, "lblMessage");
					strShown = oDialog.Text + "|" + oMessage.Text + "|" + (oMessage.Visible && oMessage.Width > 0);
					Install.Find<Button>(oDialog, "cmdRetry").PerformClick();
				});
				Assert.Equal("Insert Disk 2|Insert the second installation disk.|True", strShown);
				Assert.Equal(DialogResult.Retry, eResult);
				// A plain Retry leaves NewVolume empty.
				Assert.Equal("", oDialog.NewVolume);
			}
		}

		[Fact]
		public void ANewVolumeClosesTheInsertMediaDialogWithRetryAndItsRoot()
		{
			using (InsertInstallMediaForm oDialog = new InsertInstallMediaForm("Insert Disk", "Insert the disk."))
			{
				DialogResult eResult = Install.Show(oDialog, oDialog.ShowDialog, () => true, () =>
				{
					// A device-arrival broadcast for a volume whose unit mask holds drive E (bit 4).
					IntPtr pVolume = Marshal.AllocHGlobal(16);
					Marshal.StructureToPtr(new InsertInstallMediaForm.DEV_BROADCAST_VOLUME { dbcv_size = 16, dbcv_devicetype = 2, dbcv_unitmask = 0x10 | 0x40 }, pVolume, false);
					// 0x219 with wParam 0x8000 is the Windows device-change message for a device
					// arrival; WndProc is protected, so it is invoked by reflection.
					Message oMessage = Message.Create(oDialog.Handle, 0x219, new IntPtr(0x8000), pVolume);
					typeof(Form).GetMethod("WndProc", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
						.Invoke(oDialog, new object[] { oMessage });
					// The buffer is freed only after Invoke returns, because WndProc reads the
					// structure synchronously.
					Marshal.FreeHGlobal(pVolume);
				});
				Assert.Equal(DialogResult.Retry, eResult);
				// The unit mask sets bits 4 and 6 (E and G), and the expected root is E, so the
				// dialog takes the lowest set bit.
				Assert.Equal(@"E:\", oDialog.NewVolume);
			}
		}
	}
}
