/*
 * Shows a Retry/Cancel prompt asking for install media, with caller-supplied title and message.
 * WndProc watches device-change messages. When a logical volume arrives, the form records its
 * drive root in NewVolume, sets DialogResult to Retry and closes itself. NewVolume is cleared each
 * time the form becomes visible, so it is empty after a manual Retry or Cancel. GetCDDrives
 * separately lists the roots of drives that GetDriveTypeA reports as CD-ROM.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.ComponentModel;

namespace Galtarix.AscentCapture.UserInterface
{
	public class InsertInstallMediaForm : System.Windows.Forms.Form
	{
		public InsertInstallMediaForm(string strTitle, string strMessage)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			Text = strTitle;
			lblMessage.Text = strMessage;
		}

		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}

			}
			base.Dispose( disposing );
		}

		public string NewVolume
		{
			get {return m_strNewVolume;}
		}

		/// <summary>
		/// Drives collect into a semicolon list; "D:\;E:\;" loses its last separator and splits
		/// into "D:\" and "E:\". The empty check returns a zero-length array instead of Split's
		/// single empty string.
		/// </summary>
		public string[] GetCDDrives()
		{
			string strList = string.Empty;
			foreach (string strDrive in Environment.GetLogicalDrives())
 			{
                // CD-ROM
				if (DRIVE_CDROM == GetDriveTypeA(strDrive))
				{
					strList += strDrive+";";
				}
			}

			if (strList.Length == 0)
			{
				return new string[0];
			}

			return  strList.Substring(0, strList.Length-1).Split(';');
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InsertInstallMediaForm));
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdRetry = new System.Windows.Forms.Button();
			this.lblMessage = new System.Windows.Forms.Label();
            tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tableLayoutPanel1
			// 
            resources.ApplyResources(tableLayoutPanel1, "tableLayoutPanel1");
			tableLayoutPanel1.Controls.Add(this.cmdCancel, 2, 0);
			tableLayoutPanel1.Controls.Add(this.cmdRetry, 0, 0);
			tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// cmdCancel
			// 
			resources.ApplyResources(this.cmdCancel, "cmdCancel");
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cmdCancel.Name = "cmdCancel";
			// 
			// cmdRetry
			// 
			resources.ApplyResources(this.cmdRetry, "cmdRetry");
			this.cmdRetry.DialogResult = System.Windows.Forms.DialogResult.Retry;
			this.cmdRetry.Name = "cmdRetry";
			// 
			// lblMessage
			// 
			resources.ApplyResources(this.lblMessage, "lblMessage");
			this.lblMessage.Name = "lblMessage";
			// 
			// InsertInstallMediaForm
			// 
			this.AcceptButton = this.cmdRetry;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cmdCancel;
            this.Controls.Add(tableLayoutPanel1);
			this.Controls.Add(this.lblMessage);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "InsertInstallMediaForm";
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		protected override void WndProc(ref Message m)
		{
			// Every message, handled or not, still reaches base.WndProc.
			if (m.Msg == WM_DEVICECHANGE)
			{
				if (m.WParam.ToInt32() == DBT_DEVICEARRIVAL)
				{
					OnDeviceArrival(m);
				}
			}

			// Defer the call to the base class
			base.WndProc(ref m);
		}

		/// <summary>
		/// The device type is read at byte offset 4 of the header, after the size field, before the
		/// full structure is marshalled, because only volume notifications carry a unit mask.
		/// </summary>
		private void OnDeviceArrival(Message m)
		{
			// read the device broadcast header
			int nDevType = Marshal.ReadInt32(m.LParam, 4);

			if (nDevType == DBT_DEVTYP_VOLUME)
			{
				DEV_BROADCAST_VOLUME oDevVol = (DEV_BROADCAST_VOLUME) Marshal.PtrToStructure(m.LParam, typeof(DEV_BROADCAST_VOLUME));
				int nDeviceMask = oDevVol.dbcv_unitmask;
				// Bit n of the mask is drive letter A+n; mask 0x10 reaches bit 4 and gives "E:\".
				// Only the lowest set bit is used.
				for (int iDeviceMask = 0 ; iDeviceMask < 26; iDeviceMask++)
				{
					if ((nDeviceMask & 1) != 0)
					{
						const int A = 'A';
						int nDrive = A + iDeviceMask;
						m_strNewVolume = ((char) (nDrive)).ToString() + @":\";
						DialogResult = System.Windows.Forms.DialogResult.Retry;
						Close();
						break;
					}
					nDeviceMask >>= 1;
				}
			}
		}

		protected override void OnVisibleChanged(EventArgs e)
		{
			if (Visible)
			{
				m_strNewVolume = string.Empty;
			}

			base.OnVisibleChanged (e);
		}

		/// <summary>
		/// Marshalled in field order from the message's LParam; only dbcv_unitmask is used.
		/// </summary>
		public struct DEV_BROADCAST_VOLUME
		{
			public int dbcv_size;
			public int dbcv_devicetype;
			public int dbcv_reserved;
			public int dbcv_unitmask;
		}

		private string m_strNewVolume = string.Empty;

		private const int WM_DEVICECHANGE		= 0x219;	// device-change message 
		private const int DBT_DEVICEARRIVAL		= 0x8000;	// system detected a new device 
		private const int DBT_DEVTYP_VOLUME		= 0x00000002; // logical volume 
		[DllImport("kernel32", SetLastError=true)]
		private static extern int GetDriveTypeA(string nDrive);
		private const int DRIVE_CDROM		= 5; // Drive is a CD-ROM

		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.Button cmdRetry;
		private System.Windows.Forms.Label lblMessage;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
	}
}
