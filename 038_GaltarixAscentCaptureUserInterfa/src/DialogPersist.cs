/*
 * Saves and restores the Checked state of each CheckBox and RadioButton on a form, under settings
 * subkey "application\form name" with the control name as value name. Both public methods set the
 * shared m_strSubKey first and then walk the control tree recursively. Check and radio boxes are
 * leaves there, and any other control is searched for children. Controls with the same name in
 * different containers share one stored value.
 */
using System;
using System.Windows.Forms;

using Galtarix.RENLETEC.Configuration;

namespace Galtarix.AscentCapture.UserInterface
{
	public class DialogPersist
	{
		public DialogPersist(string strApplicationName)
		{
			m_strApplicationName = strApplicationName;
		}

		public void SaveStates(Form oDialog)
		{
			// The subkey is rebuilt on each call, so one instance can serve several forms;
			// application "Scan" and form "Options" give "Scan\Options".
			m_strSubKey = String.Format("{0}\\{1}",m_strApplicationName, oDialog.Name);
			foreach (Control oControl in oDialog.Controls)
			{
				SaveAll(oControl);
			}
		}

		public void RetrieveStates(Form oDialog)
		{
			m_strSubKey = String.Format("{0}\\{1}",m_strApplicationName, oDialog.Name);
			foreach (Control oControl in oDialog.Controls)
			{
				RetrieveAll(oControl);
			}
		}

		private void SaveAll(Control oControl)
		{
			// Process the Radio and Check Boxes. If not, iterate through the controls.
			if (oControl is CheckBox)
			{
				CheckBox oCheckBox = oControl as CheckBox;
				AscentInfo.SetSubKeyValue(m_strSubKey, oCheckBox.Name, oCheckBox.Checked, true);
			}
			else if (oControl is RadioButton)
			{
				RadioButton oRadioButton = oControl as RadioButton;
				AscentInfo.SetSubKeyValue(m_strSubKey, oRadioButton.Name, oRadioButton.Checked, true);
			}
			else foreach (Control oChildControl in oControl.Controls)
				 {
					 SaveAll(oChildControl);
				 }
		}

		private void RetrieveAll(Control oControl)
		{
			// Process the Radio and Check Boxes. If not, iterate through the controls.
			if (oControl is CheckBox)
			{
				CheckBox oCheckBox = oControl as CheckBox;
				// The control's current state is the default when nothing is stored.
				oCheckBox.Checked = RetrieveCheckState(oCheckBox.Name ,oCheckBox.Checked);
			}
			else if (oControl is RadioButton)
			{
				RadioButton oRadioButton = oControl as RadioButton;
				oRadioButton.Checked = RetrieveCheckState(oRadioButton.Name, oRadioButton.Checked);
			}
			else foreach (Control oChildControl in oControl.Controls)
				 {
					 RetrieveAll(oChildControl);
				 }
		}

		/// <summary>
		/// A string value counts as true only when it matches bool.ToString() "True" in any case; a
		/// stored value of any other non-bool type makes the cast throw.
		/// </summary>
		private bool RetrieveCheckState(string strControlName, bool bDefault)
		{
			object oValue = AscentInfo.GetSubKeyValue(m_strSubKey, strControlName, bDefault, true);
			// Compatibility with values stored as strings.
			if (oValue is string)
			{
				return (oValue.ToString().Equals(true.ToString(), StringComparison.CurrentCultureIgnoreCase));
			}

            return (bool)oValue;
		}

		#region -- Member variables --
		private string m_strApplicationName;
		private string m_strSubKey;
		#endregion
	}
}
