/*
 * Shows recovery progress in a small topmost form, with a count, the current file name and a
 * progress bar. RecoverEngine subscribes UpdateProgress to its progress event and calls it once
 * per drawing on the same thread, so each call shows the form and repaints it at once. The cancel
 * button sets the static RecoverEngine.isCancel flag, which the recovery loop reads between
 * drawings. F1 and the help button open the RECOVERALL help topic.
 */
using System.ComponentModel;
using System.Windows.Forms;

using Autodesk.AutoCAD.Internal.Forms;

namespace Autodesk.AutoCAD.RecoverAll
{
    public class ProgressDialog : Form
    {
        public ProgressDialog()
        {
            this.InitializeComponent();
            helpProvider_ = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            helpProvider_.HelpTopic = "RECOVERALL";
        }

        /// <summary>
        /// For i=3, j=10 and str C:\dwg\plan.dwg, the count text is built from the
        /// ProgressFormatText resource with 3 and 10, the name label shows plan.dwg and the bar
        /// stands at 3 of 10. A path without a backslash is shown whole, because LastIndexOf
        /// returns -1.
        /// </summary>
        public void UpdateProgress(int i, int j, string str)
        {
            // eg I /Y files
            string sText = LocalResources.ProgressFormatText;
            drawingProgress.Text = string.Format(sText, i, j);
            fileName.Text = str.Substring(str.LastIndexOf('\\') + 1);

            // Maximum is set before Value because Value must lie between Minimum and Maximum; an i
            // above j would throw.
            progressBar.Minimum = 0;
            progressBar.Maximum = j;
            progressBar.Value = i;

            Show();
            Refresh();
            BringToFront();
        }




        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ProgressDialog));
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.recoverDrawing = new System.Windows.Forms.Label();
            this.recoverProgress = new System.Windows.Forms.Label();
            this.drawingProgress = new System.Windows.Forms.Label();
            this.fileName = new System.Windows.Forms.Label();
            this.help = new System.Windows.Forms.Button();
            this.cancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // progressBar
            // 
            resources.ApplyResources(this.progressBar, "progressBar");
            this.progressBar.Name = "progressBar";
            // 
            // recoverDrawing
            // 
            resources.ApplyResources(this.recoverDrawing, "recoverDrawing");
            this.recoverDrawing.Name = "recoverDrawing";
            // 
            // recoverProgress
            // 
            resources.ApplyResources(this.recoverProgress, "recoverProgress");
            this.recoverProgress.Name = "recoverProgress";
            // 
            // drawingProgress
            // 
            resources.ApplyResources(this.drawingProgress, "drawingProgress");
            this.drawingProgress.Name = "drawingProgress";
            // 
            // fileName
            // 
            resources.ApplyResources(this.fileName, "fileName");
            this.fileName.Name = "fileName";
            // 
            // help
            // 
            this.help.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.help, "help");
            this.help.Name = "help";
            this.help.UseVisualStyleBackColor = true;
            this.help.Click += new System.EventHandler(this.help_Click);
            // 
            // cancel
            // 
            this.cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.cancel, "cancel");
            this.cancel.Name = "cancel";
            this.cancel.UseVisualStyleBackColor = true;
            this.cancel.Click += new System.EventHandler(this.cancel_Click);
            // 
            // ProgressDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.cancel;
            this.CausesValidation = false;
            this.ControlBox = false;
            this.Controls.Add(this.cancel);
            this.Controls.Add(this.help);
            this.Controls.Add(this.recoverDrawing);
            this.Controls.Add(this.fileName);
            this.Controls.Add(this.drawingProgress);
            this.Controls.Add(this.recoverProgress);
            this.Controls.Add(this.progressBar);
            this.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Name = "ProgressDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.TopMost = true;
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ProgressDialog_KeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider_;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ProgressBar progressBar;
        private System.Windows.Forms.Label recoverDrawing;
        private System.Windows.Forms.Label recoverProgress;
        private System.Windows.Forms.Label drawingProgress;
        private System.Windows.Forms.Label fileName;
        private System.Windows.Forms.Button help;
        private System.Windows.Forms.Button cancel;

        private void cancel_Click(object sender, System.EventArgs e)
        {
            RecoverEngine.isCancel = true;
            // If the current operation is not finished we cannot have
            // faster reaction.

            Close();
        }

        private void help_Click(object sender, System.EventArgs e)
        {
            helpProvider_.InvokeHelp();
        }

        private void ProgressDialog_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F1)
                helpProvider_.InvokeHelp();
        }
    }
}
