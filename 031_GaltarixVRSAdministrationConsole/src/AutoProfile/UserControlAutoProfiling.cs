using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.CondorCentral;
using Galtarix.VRS.Administration.Console.Tools;

namespace Galtarix.VRS.Administration.Console.AutoProfile
{
    /// <summary>
    /// The auto-profiling panel: the training data of each scanner in the installation
    /// (bin\TrainingData\&lt;scanner&gt;), and its download from the shared folder.
    /// </summary>
    public class UserControlAutoProfiling : XtraUserControl
    {
        private readonly ListBox listTrainingData = new ListBox();

        public UserControlAutoProfiling()
        {
            Controls.Add(new Label { Text = "Training data:", Location = new Point(8, 8), AutoSize = true });
            listTrainingData.Name = "listTrainingData";
            listTrainingData.SetBounds(8, 32, 380, 200);
            Controls.Add(listTrainingData);
        }

        private static string LocalFolder
        {
            get { return Path.Combine(Utilities.InstallationDirectory, Path.Combine(Utilities.c_bin, Utilities.c_TrainingData)); }
        }

        public void Initialize(ICondorAll condorSettings)
        {
            listTrainingData.Items.Clear();
            if (Directory.Exists(LocalFolder))
            {
                foreach (string folder in Directory.GetDirectories(LocalFolder))
                {
                    listTrainingData.Items.Add(Path.GetFileName(folder));
                }
            }
        }

        /// <summary>Copies the scanner's shared training data over the local copy.</summary>
        public void DownloadTrainingData(string scannerName)
        {
            string fileName = AdminConsoleUtils.ScannerNameToFileName(scannerName);
            string source = Path.Combine(Path.Combine(Utilities.SharedLocalFolder, Utilities.c_TrainingData), fileName);
            if (!Directory.Exists(source))
            {
                return;
            }

            string target = Path.Combine(LocalFolder, fileName);
            Directory.CreateDirectory(target);
            foreach (string file in Directory.GetFiles(source))
            {
                File.Copy(file, Path.Combine(target, Path.GetFileName(file)), true);
            }
        }

        /// <summary>No download runs in the background; nothing to stop.</summary>
        public void Terminate()
        {
        }

        /// <summary>The training data lives in its folders; the panel keeps no settings.</summary>
        public void LoadSettings()
        {
        }

        public void SaveSettings()
        {
        }
    }
}
