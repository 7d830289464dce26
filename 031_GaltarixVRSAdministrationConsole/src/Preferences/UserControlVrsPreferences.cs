/*
 * Shows the installation and licence state set by the main window, lets the user pick the image
 * engine language and asks the main window to download the shared profiles. The main window fills
 * the public properties and calls LoadSettings, after which the combo shows the stored language.
 * SaveSettings writes the language back only when the choice differs from the one last loaded or
 * saved. Each time the control becomes visible, the state line is rebuilt from the properties.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.VRS.Administration.Console.Tools;

namespace Galtarix.VRS.Administration.Console.Preferences
{
    /// <summary>Asks the main window to download the shared profiles and training data now.</summary>
    public delegate void UpdateNow();

    /// <summary>Lets the main window recompute which sections may be used.</summary>
    public delegate void SetPanelAccess();

    /// <summary>
    /// The console preferences: the language of the scanner image engine, and an update of the
    /// shared profiles on request.
    /// </summary>
    public class UserControlVrsPreferences : XtraUserControl
    {
        /// <summary>
        /// Called by the update button; when no handler is set, a click does nothing.
        /// </summary>
        public UpdateNow updateNow;
        public SetPanelAccess setPanelAccess;

        private readonly LabelControl labelState = new LabelControl();
        private readonly ComboBox comboLanguage = new ComboBox();
        private readonly SimpleButton buttonUpdateNow = new SimpleButton();
        /// <summary>
        /// Culture identifier last read from or written to the configuration; SaveSettings compares
        /// the choice against it to skip unchanged writes.
        /// </summary>
        private int m_LoadedLanguageID;

        public UserControlVrsPreferences()
        {
            labelState.AutoSize = true;
            labelState.Location = new Point(8, 8);
            Controls.Add(labelState);

            Controls.Add(new Label { Text = "Language:", Location = new Point(8, 83), AutoSize = true });
            comboLanguage.Name = "comboLanguage";
            comboLanguage.DropDownStyle = ComboBoxStyle.DropDownList;
            comboLanguage.SetBounds(130, 80, 220, 22);
            // The items are VrsLanguage names, while loading and saving map them through
            // VrsLanguageCultureIdentifier, so the two enums must share their names for a choice
            // to round-trip.
            comboLanguage.Items.AddRange(Enum.GetNames(typeof(VrsLanguage)));
            Controls.Add(comboLanguage);

            buttonUpdateNow.Text = "&Update shared profiles now";
            buttonUpdateNow.Name = "buttonUpdateNow";
            buttonUpdateNow.SetBounds(130, 116, 220, 26);
            buttonUpdateNow.Click += (s, e) => { if (updateNow != null) updateNow(); };
            Controls.Add(buttonUpdateNow);
        }

        public InstallationType InstallType { get; set; }

        public bool KCInstalled { get; set; }

        public TheLicenseState LicenseState { get; set; }

        public VrsLicenseLevel ProductLevel { get; set; }

        public bool OEMInstallation { get; set; }

        public bool VRSRunning { get; set; }

        /// <summary>The language stored as its culture identifier; 0 is the system's language.</summary>
        public void LoadSettings()
        {
            m_LoadedLanguageID = Utilities.GetConfigParamInt(Utilities.VirtualRescanCategory, Utilities.c_VRSLanguageID, 0);
            // An identifier with no matching name yields null, and the combo then falls back to
            // System.
            string name = Enum.GetName(typeof(VrsLanguageCultureIdentifier), m_LoadedLanguageID);
            comboLanguage.SelectedItem = name ?? VrsLanguage.System.ToString();
        }

        /// <summary>Stores the language when the user chose another one.</summary>
        public void SaveSettings()
        {
            if (comboLanguage.SelectedItem == null)
            {
                return;
            }

            // Enum.Parse throws if the selected name is not in VrsLanguageCultureIdentifier.
            int lcid = (int)Enum.Parse(typeof(VrsLanguageCultureIdentifier), (string)comboLanguage.SelectedItem);
            if (lcid != m_LoadedLanguageID)
            {
                Utilities.SetConfigParamInt(Utilities.VirtualRescanCategory, Utilities.c_VRSLanguageID, lcid);
                // Recording the written value means a second save with the same choice writes
                // nothing.
                m_LoadedLanguageID = lcid;
            }
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible)
            {
                labelState.Text = string.Format("Installation: {0}    Licence: {1} ({2})\nCapture installed: {3}    VRS running: {4}",
                    InstallType, LicenseState, ProductLevel, KCInstalled ? "yes" : "no", VRSRunning ? "yes" : "no");
                // The button cannot start a download while VRS is running; this is re-evaluated
                // each time the panel is shown.
                buttonUpdateNow.Enabled = !VRSRunning;
            }
        }
    }
}
