/*
 * Builds a fixed dialog in code with a user ID box, a masked password box, a dark red message
 * line, and OK and Cancel buttons. Each button's DialogResult closes the form with that result,
 * and AcceptButton and CancelButton let Enter and Escape press them.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Galtarix.PFCapture
{
	/// <summary>The logon prompt of ProfileCapture.ValidateUser: user ID and password, OK and Cancel.</summary>
	internal class LogonForm : Form
	{
		private readonly TextBox m_txtUser = new TextBox { Location = new Point(100, 12), Width = 180 };
		private readonly TextBox m_txtPassword = new TextBox { Location = new Point(100, 42), Width = 180, UseSystemPasswordChar = true };

		internal LogonForm(string strMessage)
		{
			Text = "Log On";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterScreen;
			MinimizeBox = MaximizeBox = false;
			ClientSize = new Size(300, 130);
			Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(124, 96) };
			Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(205, 96) };
			// The message line is empty on the first prompt; ValidateUser passes its error text on
			// each retry.
			Controls.AddRange(new Control[]
			{
				new Label { Text = "User ID:", Location = new Point(12, 15), AutoSize = true }, m_txtUser,
				new Label { Text = "Password:", Location = new Point(12, 45), AutoSize = true }, m_txtPassword,
				new Label { Text = strMessage, Location = new Point(12, 72), AutoSize = true, ForeColor = Color.DarkRed },
				btnOK, btnCancel
			});
			AcceptButton = btnOK;
			CancelButton = btnCancel;
		}

		internal string UserID
		{
			// Only the user ID is trimmed; the password comes back exactly as typed.
			get { return m_txtUser.Text.Trim(); }
		}

		internal string Password
		{
			get { return m_txtPassword.Text; }
		}
	}
}
