/*
 * Lists the profile files of the installation's profile folder, copies the shared profiles into it
 * on request and publishes the selected one to the shared folder. LoadSettings reads the last used
 * profile from the admin configuration, and Initialize then rebuilds the list and reselects that
 * profile, so LoadSettings should run first for the selection to show. SaveSettings stores the
 * current selection back. Publishing calls the settings-update callback given to Initialize.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.CondorCentral;
using Galtarix.VRS.Administration.Console.Tools;
using static Galtarix.VRS.Administration.Console.Tools.Utilities;

namespace Galtarix.VRS.Administration.Console.ProfileManager
{
    /// <summary>
    /// The profile manager panel: the scanner profiles of the installation (bin\Profiles), their
    /// download from the shared folder and the publishing of one profile to it.
    /// </summary>
    public class UserControlProfileManager : XtraUserControl
    {
        private readonly ListBox listProfiles = new ListBox();
        private readonly SimpleButton buttonPublish = new SimpleButton();
        /// <summary>
        /// Supplied by Initialize and invoked after each publish copy; when it is null, the call is
        /// skipped.
        /// </summary>
        private SettingsUpdateDelegate m_SettingsUpdate;
        /// <summary>
        /// File name of the last used profile, kept so that a save with nothing selected does not
        /// erase it.
        /// </summary>
        private string m_LastUsedProfile;

        public UserControlProfileManager()
        {
            Controls.Add(new Label { Text = "Profiles:", Location = new Point(8, 8), AutoSize = true });
            listProfiles.Name = "listProfiles";
            listProfiles.SetBounds(8, 32, 380, 200);
            Controls.Add(listProfiles);

            buttonPublish.Text = "&Publish";
            buttonPublish.Name = "buttonPublish";
            buttonPublish.SetBounds(400, 32, 120, 26);
            buttonPublish.Click += buttonPublish_Click;
            Controls.Add(buttonPublish);
        }

        private static string SharedProfilesFolder
        {
            get { return Path.Combine(Utilities.SharedLocalFolder, Utilities.c_Profiles); }
        }

        public string CurrentDefaultScanner
        {
            get { return Utilities.GetScannerID(); }
        }

        public void Initialize(ICondorAll condorSettings, SettingsUpdateDelegate settingsUpdate, InstallationType installType, bool disablePublish, bool oemInstallation)
        {
            m_SettingsUpdate = settingsUpdate;
            buttonPublish.Enabled = !disablePublish;

            // The list is rebuilt from the files' names alone; a missing folder leaves it empty,
            // and subfolders are not listed.
            listProfiles.Items.Clear();
            if (Directory.Exists(Utilities.ProfilesFolder))
            {
                foreach (string file in Directory.GetFiles(Utilities.ProfilesFolder))
                {
                    listProfiles.Items.Add(Path.GetFileName(file));
                }
            }
            listProfiles.SelectedItem = m_LastUsedProfile;
        }

        /// <summary>Copies the shared profiles over the installation's profiles.</summary>
        public void DownloadProfiles()
        {
            // Without a shared folder, nothing is copied and the local profiles stay as they are.
            if (!Directory.Exists(SharedProfilesFolder))
            {
                return;
            }

            Directory.CreateDirectory(Utilities.ProfilesFolder);
            foreach (string file in Directory.GetFiles(SharedProfilesFolder))
            {
                // Only files are copied, and each overwrites a local file of the same name. Local
                // profiles with no shared counterpart remain, and the list is not refreshed until
                // Initialize runs again.
                File.Copy(file, Path.Combine(Utilities.ProfilesFolder, Path.GetFileName(file)), true);
            }
        }

        /// <summary>Nothing runs in the background; nothing to stop.</summary>
        public void Terminate()
        {
        }

        public void LoadSettings()
        {
            using (AdminConfigUtility utility = new AdminConfigUtility())
            {
                m_LastUsedProfile = utility.Load().LastUsedProfile;
            }
        }

        public void SaveSettings()
        {
            using (AdminConfigUtility utility = new AdminConfigUtility())
            {
                AdminConfig config = utility.Load();
                // With nothing selected, the previously loaded name is saved again.
                config.LastUsedProfile = (string)listProfiles.SelectedItem ?? m_LastUsedProfile;
                utility.Save(config);
            }
        }

        private void buttonPublish_Click(object sender, EventArgs e)
        {
            string profile = (string)listProfiles.SelectedItem;
            if (profile == null)
            {
                return;
            }

            // The shared folder is created on the first publish; a profile of the same name
            // already there is overwritten.
            Directory.CreateDirectory(SharedProfilesFolder);
            File.Copy(Path.Combine(Utilities.ProfilesFolder, profile), Path.Combine(SharedProfilesFolder, profile), true);
            if (m_SettingsUpdate != null)
            {
                m_SettingsUpdate();
            }
        }
    }
}
