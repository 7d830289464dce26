/*
 * Turns a button into an auto-repeat control. Holding the left mouse button raises MoveTo once
 * right away, again after a start delay, then at a steady interval while the pointer stays over
 * the button. A Windows Forms timer drives the repeats; isMoveStart marks a press in progress and
 * isMoveDelay marks that the next tick is the first. Releasing the button or losing mouse capture
 * stops the timer and raises EndMove.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace ConDataGrid
{
    public class MoveButton : Button
    {
        /// <summary>
        /// Both are in milliseconds, as the timer's Interval expects: wait 200 ms before repeating,
        /// then raise MoveTo every 50 ms.
        /// </summary>
        private const int DefaultMoveToInterval = 50;
        private const int DefaultMoveToDelay = 200;
        private bool isMoveStart = false;
        private bool isMoveDelay = false;
        private Timer timer1;
        private int moveToInterval = DefaultMoveToInterval;
        private int moveToDelay = DefaultMoveToDelay;
        public MoveButton():base()
        {
            this.MouseDown += new MouseEventHandler(MoveButton_MouseDown);
            this.MouseUp += new MouseEventHandler(MoveButton_MouseUp);
            this.MouseCaptureChanged += new System.EventHandler(MoveButton_MouseCaptureChanged);
            this.timer1 = new Timer();
            this.timer1.Tick += new System.EventHandler(timer1_Tick);
        }

        public int MoveToInterval
        {
            get { return moveToInterval; }
            // Zero or negative values are ignored and the old value kept; a new value only applies
            // from the next press, because the timer switches to it only on its first tick.
            set
            {
                if(value>0)
                {
                    moveToInterval = value;
                }
            }
        }

        public int MoveToDelay
        {
            get { return moveToDelay; }
            set
            {
                if (value > 0)
                {
                    moveToDelay = value;
                }
            }
        }

        public event System.EventHandler MoveTo;
        private void OnMoveTo()
        {
            EventArgs e = new EventArgs();
            if (this.MoveTo != null && e != null)
            {
                this.MoveTo(this, e);
            }
        }

        public event System.EventHandler EndMove;
        private void OnEndMove()
        {
            EventArgs e = new EventArgs();
            if (this.EndMove != null && e != null)
            {
                this.EndMove(this, e);
            }
        }

        private void MoveButton_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if ((e.Button & System.Windows.Forms.MouseButtons.Left) == System.Windows.Forms.MouseButtons.Left)
            {
                // Capturing the mouse routes the later MouseUp here even when the pointer has left
                // the button.
                isMoveStart = true;
                if (!this.Capture)
                {
                    this.Capture = true;
                }
                isMoveDelay = true;
                timer1.Interval = MoveToDelay;
                timer1.Start();
                // The first MoveTo fires on the press itself; the timer only supplies the repeats.
                this.OnMoveTo();
            }
        }

        private void MoveButton_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if ((e.Button & System.Windows.Forms.MouseButtons.Left) == System.Windows.Forms.MouseButtons.Left)
            {
                if (isMoveStart)
                {
                    // Clearing the flag before releasing capture matters: setting Capture false
                    // raises MouseCaptureChanged, which then sees no press in progress and does
                    // not raise EndMove a second time.
                    isMoveStart = false;
                    if (this.Capture)
                    {
                        this.Capture = false;
                    }
                    timer1.Stop();
                    OnEndMove();
                }
            }
            
        }

        private void MoveButton_MouseCaptureChanged(object sender, System.EventArgs e)
        {
            // Ends the press the same way when capture is lost without a MouseUp reaching this
            // button.
            if (isMoveStart)
            {
                if (!this.Capture)
                {
                    isMoveStart = false;
                    timer1.Stop();
                    this.OnEndMove();
                }
            }
        }

        private void timer1_Tick(object sender, System.EventArgs e)
        {
            if (!isMoveStart)
            {
                timer1.Stop();
                return;
            }
            if (!this.Enabled || !this.Capture)
            {
                timer1.Stop();
                return;
            }

            // Ticks while the pointer is off the button skip MoveTo but keep the timer running, so
            // moving back over it resumes repeating.
            Point point = this.PointToClient(MousePosition);
            if (ClientRectangle.Contains(point))
            {
                this.OnMoveTo();
            } 

            // After the first tick the interval drops from the delay to the repeat rate, e.g. 200
            // ms, then every 50 ms with the defaults.
            if (isMoveDelay)
            {
                isMoveDelay = false;
                timer1.Interval = MoveToInterval;
            }
        }
    }
}
