/*
 * Shows a modal wait dialog while a caller-supplied ThreadStart runs on a new worker thread, with
 * a progress bar, an elapsed-time label and an optional Cancel button. ShowDialog starts the
 * worker, records the start time and sizes the form to show or hide the Cancel area, depending on
 * whether any CancelEvent handler is attached. A WinForms timer ticks on the UI thread: it
 * refreshes the elapsed time and, once the worker is no longer alive, fills the bar and closes the
 * form. Cancel only raises CancelEvent and swaps the labels; stopping the worker is up to the
 * handler.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
    public class WaitForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Subscribing before ShowDialog is what makes the Cancel area visible and enabled;
        /// handlers run on the UI thread from the button click.
        /// </summary>
        public event EventHandler CancelEvent;

        public delegate void UpdateProgressEventHandler(int nNewValue);

        private DateTime m_dtmStart;
        private Thread m_oWorkerThread;

        private System.Windows.Forms.Timer tmrCheckClose;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button cmdCancel;
        private System.Windows.Forms.ProgressBar prgWaitProgress;
        private System.Windows.Forms.Label lblMayTakeMinutes;
        private System.Windows.Forms.Label lblPleaseWait;
        private System.Windows.Forms.Label lblCancelInProgress;
        private System.Windows.Forms.Label lblTime;

        public WaitForm()
        {
            InitializeComponent();
            // Making cmdCancel the form's CancelButton gave it DialogResult.Cancel, which would
            // close the dialog at once on Cancel or Escape while the worker still runs; the
            // dialog closes only when the worker ends.
            cmdCancel.DialogResult = DialogResult.None;
            // The cancel-in-progress label takes the same spot and size as lblMayTakeMinutes, so
            // the two can be swapped in place when Cancel is pressed.
            lblCancelInProgress.Location = lblMayTakeMinutes.Location;
            lblCancelInProgress.Size = lblMayTakeMinutes.Size;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WaitForm));
            lblMayTakeMinutes = new System.Windows.Forms.Label();
            lblPleaseWait = new System.Windows.Forms.Label();
            tmrCheckClose = new System.Windows.Forms.Timer(components);
            cmdCancel = new System.Windows.Forms.Button();
            prgWaitProgress = new System.Windows.Forms.ProgressBar();
            lblTime = new System.Windows.Forms.Label();
            lblCancelInProgress = new System.Windows.Forms.Label();
            SuspendLayout();
            // 
            // lblMayTakeMinutes
            // 
            resources.ApplyResources(lblMayTakeMinutes, "lblMayTakeMinutes");
            lblMayTakeMinutes.FlatStyle = FlatStyle.System;
            lblMayTakeMinutes.Name = "lblMayTakeMinutes";
            // 
            // lblPleaseWait
            // 
            lblPleaseWait.FlatStyle = FlatStyle.System;
            resources.ApplyResources(lblPleaseWait, "lblPleaseWait");
            lblPleaseWait.Name = "lblPleaseWait";
            // 
            // tmrCheckClose
            // 
            tmrCheckClose.Enabled = true;
            tmrCheckClose.Tick += tmrCheckClose_Tick;
            // 
            // cmdCancel
            // 
            cmdCancel.DialogResult = DialogResult.Cancel;
            resources.ApplyResources(cmdCancel, "cmdCancel");
            cmdCancel.Name = "cmdCancel";
            cmdCancel.Click += cmdCancel_Click;
            // 
            // prgWaitProgress
            // 
            resources.ApplyResources(prgWaitProgress, "prgWaitProgress");
            prgWaitProgress.Maximum = 0;
            prgWaitProgress.Name = "prgWaitProgress";
            // 
            // lblTime
            // 
            resources.ApplyResources(lblTime, "lblTime");
            lblTime.Name = "lblTime";
            // 
            // lblCancelInProgress
            // 
            lblCancelInProgress.FlatStyle = FlatStyle.System;
            resources.ApplyResources(lblCancelInProgress, "lblCancelInProgress");
            lblCancelInProgress.Name = "lblCancelInProgress";
            // 
            // WaitForm
            // 
            resources.ApplyResources(this, "$this");
            CancelButton = cmdCancel;
            ControlBox = false;
            Controls.Add(lblCancelInProgress);
            Controls.Add(lblPleaseWait);
            Controls.Add(prgWaitProgress);
            Controls.Add(cmdCancel);
            Controls.Add(lblMayTakeMinutes);
            Controls.Add(lblTime);
            Cursor = Cursors.WaitCursor;
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "WaitForm";
            ShowInTaskbar = false;
            ResumeLayout(false);
        }
        #endregion

        public int MaxValue
        {
            get
            {
                return prgWaitProgress.Maximum;
            }
            set
            {
                prgWaitProgress.Maximum = value;
            }
        }

        public int CurrentValue
        {
            get
            {
                return prgWaitProgress.Value;
            }
            set
            {
                prgWaitProgress.Value = value;
                // Pumps pending window messages after each change so the bar can repaint.
                Application.DoEvents();
            }
        }

        public bool ShowTiming
        {
            set
            {
                lblTime.Visible = value;
            }
        }

        public TimeSpan ElapsedTime
        {
            get
            {
                DateTime dtmNow = DateTime.Now;
                return dtmNow - m_dtmStart;
            }
        }

        public DialogResult ShowDialog(IWin32Window frmOwner, ThreadStart oStart)
        {
            // The bar's Maximum starts at 0 from the designer, and a Value above Maximum throws,
            // so callers set MaxValue before reporting progress.
            CurrentValue = 0;
            m_oWorkerThread = new Thread(oStart);
            m_oWorkerThread.Start();
            // The start time is taken after the worker is launched, so ElapsedTime counts from
            // just after Start.
            m_dtmStart = DateTime.Now;
            tmrCheckClose.Enabled = true;
            bool fEnableCancel = (this.CancelEvent != null);
            if (fEnableCancel)
            {
                // With a handler, the form ends half a bar-height below the Cancel button; without
                // one, it is cut at the bar's top, so the bar and button fall outside the visible
                // area.
                this.Height = cmdCancel.Bottom + (prgWaitProgress.Height / 2);
                cmdCancel.Enabled = true;
            }
            else
            {
                this.Height = prgWaitProgress.Top;
            }
            lblCancelInProgress.Visible = false;
            lblMayTakeMinutes.Visible = true;
            return base.ShowDialog(frmOwner);
        }

        public void OnUpdateProgress(int nNewValue)
        {
            CurrentValue = nNewValue;
        }

        private void tmrCheckClose_Tick(object sender, EventArgs e)
        {
            // TimeSpan text looks like 00:00:05.1234567; keeping two characters from the last dot
            // leaves one decimal, giving 00:00:05.1. With no fraction there is no dot, and the
            // text stays whole.
            lblTime.Text = ElapsedTime.ToString();
            int l_nIndex = lblTime.Text.LastIndexOf('.');
            if (l_nIndex > 0)
            {
                lblTime.Text = lblTime.Text.Substring(0, 2 + l_nIndex);
            }
            // The null check covers ticks that arrive before ShowDialog has started a worker.
            if ((m_oWorkerThread != null) && (!m_oWorkerThread.IsAlive))
            {
                // Closing ends the modal loop, so ShowDialog returns only after the worker has
                // finished.
                CurrentValue = MaxValue;
                Close();
            }
        }

        private void cmdCancel_Click(object sender, System.EventArgs e)
        {
            if (CancelEvent != null)
            {
                CancelEvent(sender, e);
            }
            // The button is disabled after one press, so CancelEvent fires at most once until
            // ShowDialog enables it again.
            cmdCancel.Enabled = false;
            lblCancelInProgress.Visible = true;
            lblMayTakeMinutes.Visible = false;
        }
    }
}
