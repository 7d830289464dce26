/*
 * Runs the VTOPTIONS command through HostRun, with the plug-in path placed ahead of the commands,
 * and hands each window that opens to the next supplied action in turn. The tests set controls and
 * press OK or Cancel, then search the returned drawing text for SYSVAR lines. A second VTOPTIONS
 * in the same run reads back what the first one saved.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CadHostTests;
using Xunit;

namespace AcViewTransitionsUi.Tests
{
    /// <summary>
    /// VTOPTIONS runs through the CadHost runner; each dialog that opens is worked as a user would,
    /// from the host's message loop.
    /// </summary>
    public class VtOptionsTests
    {
        static readonly string Plugin = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Autodesk.AutoCAD.AcViewTransitionsUi.dll");

        /// <summary>Runs VTOPTIONS once per command given; each window that opens gets the next user action.</summary>
        static string Run(string[] commands, params Action<Form>[] users)
        {
            // Requires a zero code and a zero unused count before returning the drawing text.
            var run = HostRun.Run(new[] { Plugin }.Concat(commands).ToArray(), "", true, users);
            Assert.Equal(0, run.code);
            Assert.Equal(0, run.unused);
            return run.drawing;
        }

        /// <summary>
        /// Searches nested controls by name; Single throws when the name matches no control or more
        /// than one, so a renamed control fails the test at once.
        /// </summary>
        static T Find<T>(Form form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true).Single();
        }

        /// <summary>Types into the frame-rate box and leaves it for the OK button, which validates it.</summary>
        static void TypeFps(Form f, string text)
        {
            var fps = Find<TextBox>(f, "fpsTextBox_");
            fps.Focus();
            fps.Text = text;
            // Moving focus to the OK button leaves the box and raises its validation; a refused
            // value keeps the focus in the box.
            Find<Button>(f, "okButton_").Focus();
        }

        [Fact]
        public void OkWritesTheFiveSettingsAndTheNextVtOptionsShowsThem()
        {
            string shown = null;
            string drawing = Run(new[] { "VTOPTIONS", "VTOPTIONS" },
                f =>
                {
                    Find<CheckBox>(f, "enable2dCheckBox_").Checked = false;
                    Find<CheckBox>(f, "enable3dCheckBox_").Checked = true;
                    Find<CheckBox>(f, "enableDuringScriptsCheckBox_").Checked = true;
                    var speed = Find<TrackBar>(f, "speedTrackBar_");
                    speed.Value = 120;
                    // Setting Value raises ValueChanged but not Scroll, so OnScroll is invoked to
                    // raise the event a user's drag would; 120 then reads as 1200 ms and is saved
                    // as VTDURATION 1200.
                    typeof(TrackBar).GetMethod("OnScroll", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(speed, new object[] { EventArgs.Empty });
                    TypeFps(f, "20");
                    Find<Button>(f, "okButton_").PerformClick();
                },
                f =>
                {
                    // The second dialog shows the saved state: the three check states, the time
                    // label and the frame-rate text, where the typed 20 comes back as 20.0.
                    shown = string.Join(" ", Find<CheckBox>(f, "enable2dCheckBox_").Checked, Find<CheckBox>(f, "enable3dCheckBox_").Checked,
                        Find<CheckBox>(f, "enableDuringScriptsCheckBox_").Checked, Find<Label>(f, "timeLabel_").Text, Find<TextBox>(f, "fpsTextBox_").Text);
                    Find<Button>(f, "cancelButton_").PerformClick();
                });
            Assert.Equal("False True True 1200 ms 20.0", shown);
            Assert.Contains("SYSVAR VTENABLE 6", drawing);
            Assert.Contains("SYSVAR VTDURATION 1200", drawing);
        }

        [Fact]
        public void FrameRateOutsideOneToThirtyIsRefusedAndThirtyIsTaken()
        {
            string warning = null;
            bool stayed = false;
            string drawing = Run(new[] { "VTOPTIONS" },
                f =>
                {
                    // 45 is above 30, so validation opens a warning box, which goes to the second
                    // action, and focus stays in the box; 30 is then accepted.
                    TypeFps(f, "45");
                    stayed = f.ActiveControl == Find<TextBox>(f, "fpsTextBox_");
                    TypeFps(f, "30");
                    Find<Button>(f, "okButton_").PerformClick();
                },
                box =>
                {
                    warning = box.Text;
                    box.Close();
                });
            Assert.Equal("CadHost", warning);
            Assert.True(stayed);
            Assert.Contains("SYSVAR VTFPS 30", drawing);
        }

        [Fact]
        public void CancelKeepsTheSettings()
        {
            string drawing = Run(new[] { "VTOPTIONS" },
                f =>
                {
                    Find<CheckBox>(f, "enable2dCheckBox_").Checked = false;
                    TypeFps(f, "12");
                    Find<Button>(f, "cancelButton_").PerformClick();
                });
            Assert.Contains("SYSVAR VTENABLE 3", drawing);
            Assert.Contains("SYSVAR VTFPS 7", drawing);
        }
    }
}
