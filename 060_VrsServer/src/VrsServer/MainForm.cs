/*
 * Shows a small status window for the server process: a colored indicator panel, a running log of
 * per-request timings and a Kill button. The worker thread in Server calls RequestReceived and
 * ResponseSent, and each one marshals itself onto the UI thread with Invoke. The indicator turns
 * green while a sheet is processed and white once the response has gone out, when a timing line is
 * also appended. Closing the form or pressing Kill ends the engine through Server.TerminateVrsCmd.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Galtarix.Eclipse.Toolkit;

namespace VrsServer
{
	internal class MainForm : System.Windows.Forms.Form
	{
		private delegate void RequestHandler(VrsRequest request);
		private delegate void ResponseHandler(VrsResponse response);
		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.TextBox	Display;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button buttonKill;
		private System.Windows.Forms.Panel panelButtons;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panelWaiting;
		private Server			m_Server;

		public MainForm(Server server)
		{
			InitializeComponent();
			this.m_Server = server;
		}

		public void RequestReceived(VrsRequest request)
		{
			if (this.InvokeRequired)
			{
				// Invoke is synchronous, so the worker thread waits here until the UI thread has
				// repainted the indicator, then this same method runs again on the UI thread and
				// takes the else branch.
				this.Invoke(new RequestHandler(RequestReceived), new object[] { request });
			}
			else
			{
                this.panelWaiting.BackColor = Color.Green;
			}
		}
		/// <summary>
		/// Called by the server after a response has been sent to the client.
		/// </summary>
		public void ResponseSent(VrsResponse response)
		{
			if (this.InvokeRequired)
			{
				this.Invoke(new ResponseHandler(ResponseSent), new object[] { response });
			}
			else
			{
                this.panelWaiting.BackColor = Color.White;
                // Both times arrive in seconds and are shown as whole milliseconds, elapsed time
                // first and CPU time second.
                this.Display.AppendText(string.Format(Resources.VrsServerTiming, Milliseconds(response.ElapsedTime).ToString(), Milliseconds(response.CPUTime).ToString()));
			}
		}

		private static int Milliseconds(float timeSeconds)
		{
			// The cast truncates toward zero, so 0.0129 s becomes 12 ms, not 13.
			return (int)(timeSeconds * 1000);
		}

		private void MainForm_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
		{
			// Fires whenever the form closes, including through Application.Exit from
			// Server.TerminateServer, so the engine is shut down on every path that closes the
			// form.
			this.m_Server.TerminateVrsCmd();
		}

		private void buttonKill_Click(object sender, System.EventArgs e)
		{
			this.m_Server.TerminateVrsCmd();
			// The processing thread would go on with the terminated engine, so the worker ends here.
			System.Diagnostics.Process.GetCurrentProcess().Kill();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}

			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Display = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.buttonKill = new System.Windows.Forms.Button();
			this.panelButtons = new System.Windows.Forms.Panel();
			this.panel1 = new System.Windows.Forms.Panel();
			this.panelWaiting = new System.Windows.Forms.Panel();
			this.panelButtons.SuspendLayout();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// Display
			// 
			this.Display.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Display.Location = new System.Drawing.Point(0, 31);
			this.Display.Multiline = true;
			this.Display.Name = "Display";
			this.Display.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.Display.Size = new System.Drawing.Size(292, 262);
			this.Display.TabIndex = 0;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(59, 9);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(162, 13);
			this.label1.TabIndex = 1;
			this.label1.Text = "Log of Requests and Responses";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// buttonKill
			// 
			this.buttonKill.Location = new System.Drawing.Point(107, 6);
			this.buttonKill.Name = "buttonKill";
			this.buttonKill.Size = new System.Drawing.Size(75, 23);
			this.buttonKill.TabIndex = 2;
			this.buttonKill.Text = "Kill";
			this.buttonKill.UseVisualStyleBackColor = true;
			this.buttonKill.Click += new System.EventHandler(this.buttonKill_Click);
			// 
			// panelButtons
			// 
			this.panelButtons.Controls.Add(this.buttonKill);
			this.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panelButtons.Location = new System.Drawing.Point(0, 293);
			this.panelButtons.Name = "panelButtons";
			this.panelButtons.Size = new System.Drawing.Size(292, 35);
			this.panelButtons.TabIndex = 3;
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.panelWaiting);
			this.panel1.Controls.Add(this.label1);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(292, 31);
			this.panel1.TabIndex = 4;
			// 
			// panelWaiting
			// 
			this.panelWaiting.BackColor = System.Drawing.Color.White;
			this.panelWaiting.Location = new System.Drawing.Point(13, 4);
			this.panelWaiting.Name = "panelWaiting";
			this.panelWaiting.Size = new System.Drawing.Size(40, 24);
			this.panelWaiting.TabIndex = 2;
			// 
			// MainForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(292, 328);
			this.Controls.Add(this.Display);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.panelButtons);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.Name = "MainForm";
			this.Text = "VRS Server";
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.MainForm_FormClosed);
			this.panelButtons.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion
	}
}
