using System;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.Windows;
using Autodesk.Windows.Forms;
using Xunit;

namespace AutodeskWindows.Tests
{
    /// <summary>
    /// A dialog set up the way the calling parts set up theirs.
    /// </summary>
    class DialogForm : Form
    {
        public readonly ListView List = new ListView { View = View.Details };
        public readonly PictureBox Picture = new PictureBox();
        public readonly Button Ok = new Button();

        public DialogForm()
        {
            SuspendLayout();
            List.Columns.Add("Name", 100);
            List.Bounds = new Rectangle(8, 8, 200, 100);
            Picture.Image = new Bitmap(16, 16);
            Picture.Bounds = new Rectangle(8, 116, 16, 16);
            Ok.Bounds = new Rectangle(8, 140, 75, 24);
            Controls.AddRange(new Control[] { List, Picture, Ok });
            ClientSize = new Size(220, 170);
            MinimumSize = new Size(200, 150);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            this.EnableDefaultAutoScale(AutoScaleMode.Dpi, true);
            ResumeLayout(false);
            List.EnableAutoScaleColumnHeader(this);
            Picture.EnableAutoScaleImage(this);
        }

        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            this.OnScaleControl(factor);
        }
    }

    public class AutoScaleTests
    {
        /// <summary>
        /// After a scale, Windows' WinForms lays the form out for its own new bounds; Mono's
        /// ResumeLayout drops which control changed, so that layout is sent here.
        /// </summary>
        static void LayoutAsWindowsDoes(Form form)
        {
            form.PerformLayout(form, "Bounds");
            Application.DoEvents();
        }

        [Fact]
        public void FormScalesItsControlsAtAnotherDpi()
        {
            using (var form = new DialogForm())
            {
                form.Show();
                // The first pass at the screen's own DPI gave back what WorkaroundInitialSize held.
                Assert.Equal(FormBorderStyle.FixedDialog, form.FormBorderStyle);
                Assert.Equal(new Size(200, 150), form.MinimumSize);

                var completed = 0;
                form.AutoScaleCompletedRegister((s, e) => completed++);
                // What WinForms does when the form moves to a 144 DPI screen.
                form.Scale(new SizeF(1.5f, 1.5f));
                LayoutAsWindowsDoes(form);

                Assert.Equal(new ScaleFactor2D(1.5, 1.5), form.GetAbsoluteScaleFactor());
                Assert.Equal(36, form.Ok.Height);
                Assert.Equal(150, form.List.Columns[0].Width);
                Assert.Equal(new Size(24, 24), form.Picture.Image.Size);
                Assert.Equal(1, completed);
            }
        }

        [Fact]
        public void LaterScalesMultiplyAndChildrenTakeTheStep()
        {
            using (var form = new DialogForm())
            {
                form.Show();
                form.Scale(new SizeF(1.25f, 1.25f));
                form.Scale(new SizeF(1.5f, 1.5f));
                LayoutAsWindowsDoes(form);

                Assert.Equal(new ScaleFactor2D(1.875, 1.875), form.GetAbsoluteScaleFactor());
                Assert.Equal(187, form.List.Columns[0].Width);
                Assert.Equal(new ScaleFactor2D(1.875, 1.875), form.Ok.FindContainerAbsoluteScaleFactor());
            }
        }

        [Fact]
        public void ScalingEndsOnceWhenTheCompletedHandlerLaysOutTheSplitter()
        {
            using (var form = new DialogForm())
            {
                var split = new SplitContainer { Bounds = new Rectangle(8, 8, 200, 100), Panel1MinSize = 40, Panel2MinSize = 40 };
                form.Controls.Add(split);
                split.EnableAutoScaleMinSize(form);
                form.Show();

                var completed = 0;
                form.AutoScaleCompletedRegister((s, e) =>
                {
                    completed++;
                    // What a dialog does once it has scaled: give the splitter half its width.
                    split.Width = form.ClientSize.Width / 2;
                });
                // A second scale before the form's layout ends the first pass while the splitter
                // still waits; the handler's resize then completes the splitter.
                form.OnScaleControl(new SizeF(1.25f, 1.25f));
                form.OnScaleControl(new SizeF(1.5f, 1.5f));
                Assert.Equal(1, completed);
                LayoutAsWindowsDoes(form);
                Assert.Equal(2, completed);
            }
        }

        [Fact]
        public void DisposedContainerIsForgottenAndBadFactorsRefused()
        {
            var form = new DialogForm();
            form.OnScaleControl(new SizeF(2f, 2f));
            Assert.Equal(new ScaleFactor2D(2, 2), form.GetAbsoluteScaleFactor());
            Assert.Throws<ArgumentOutOfRangeException>(() => form.OnScaleControl(new SizeF(0f, 1f)));
            form.Dispose();
            Assert.Equal(ScaleFactor2D.One, form.GetAbsoluteScaleFactor());
        }
    }
}
