using System;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// This class exposes a NumericUpDown control that selects its full text on entry and click.<br/>
	/// By default, the hard coded separators '.' '-' ',' '+' are not accepted.<br/>
	/// To allow arbitrary declaration of acceptable key presses,<br/>
	/// handle the OnKeyPress event.
	/// </summary>
	public class NumericUpDownWithSelect: NumericUpDown
	{
		#region Members

		/// <summary>
		/// Indicates whether to reject the hard coded separators.
		/// </summary>
		private bool m_bNumericOnly = true;

		#endregion

		
		/// <summary>
		/// When true, the separators '.', '-', ',' and '+' are rejected.
		/// </summary>
		public bool NumericOnly
		{
			get { return m_bNumericOnly; }
			set { m_bNumericOnly = value; }
		}

		#region Overridden event handling

		protected override void OnDoubleClick(EventArgs e)
		{
			base.OnDoubleClick(e);
			SelectContents();
		}

		protected override void OnEnter(EventArgs e)
		{
			base.OnEnter(e);
			SelectContents();
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			SelectContents();
		}

		/// <summary>
		/// Checks whether the mouse pointer is IBeam and if not, select text. 
		/// if the mouse pointer is IBeam, the user is likely to modify text selection .
		/// </summary>
		private void SelectContents()
		{
			// Over the text the pointer is an I-beam. The select-all is then skipped so the user
			// can place the caret or drag a selection.
			if (Cursor.Current != Cursors.IBeam)
				Select(0, Text.Length);
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			// KeyPress handlers run first. The separators are still rejected afterwards while
			// NumericOnly is true, so negative and decimal values cannot be typed.
			base.OnKeyPress(e);
			if (NumericOnly)
			{
				// reject hard coded separators
				if (e.KeyChar == '.' || e.KeyChar == '-' || e.KeyChar == ',' || e.KeyChar == '+')
					e.Handled = true;
			}
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			base.OnKeyUp(e);
			// KeyData must equal the bare arrow key, so arrows pressed with a modifier do not
			// reselect the text.
			if (e.KeyData == Keys.Up || e.KeyData == Keys.Down)
				SelectContents();
		}



		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new AccNumUpDnAccessibleObject(this);
		}
		#endregion


	}
}
