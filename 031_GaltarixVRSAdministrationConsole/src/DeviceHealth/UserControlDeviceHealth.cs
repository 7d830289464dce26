using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.VRS.Administration.Console.Tools;

namespace Galtarix.VRS.Administration.Console.DeviceHealth
{
    /// <summary>
    /// The device health panel: whether the health of the selected scanner is analysed, kept in
    /// AdminConfig.xml.
    /// </summary>
    public class UserControlDeviceHealth : XtraUserControl
    {
        private readonly LabelControl labelStatus = new LabelControl();
        private readonly CheckBox checkAnalysis = new CheckBox();

        public UserControlDeviceHealth()
        {
            labelStatus.AutoSize = true;
            labelStatus.Location = new Point(8, 8);
            Controls.Add(labelStatus);

            checkAnalysis.Text = "Analyse the health of the selected scanner";
            checkAnalysis.Name = "checkAnalysis";
            checkAnalysis.SetBounds(8, 40, 380, 24);
            Controls.Add(checkAnalysis);
        }

        /// <summary>True when a scanner is selected, so that there is a device to report on.</summary>
        public bool Initialize()
        {
            return !string.IsNullOrEmpty(Utilities.GetScannerID());
        }

        /// <summary>The status line of the selected scanner.</summary>
        public string RefreshData()
        {
            string scanner = Utilities.GetScannerID();
            string status = string.IsNullOrEmpty(scanner)
                ? "no scanner is selected"
                : scanner + (checkAnalysis.Checked ? ", analysis on" : ", analysis off");
            labelStatus.Text = "Status: " + status;
            return status;
        }

        /// <summary>No analysis runs in the background; nothing to stop.</summary>
        public void Terminate()
        {
        }

        public void LoadSettings()
        {
            using (AdminConfigUtility utility = new AdminConfigUtility())
            {
                checkAnalysis.Checked = utility.Load().DevHealthAnalysisEnabled;
            }
        }

        public void SaveSettings()
        {
            using (AdminConfigUtility utility = new AdminConfigUtility())
            {
                AdminConfig config = utility.Load();
                config.DevHealthAnalysisEnabled = checkAnalysis.Checked;
                utility.Save(config);
            }
        }
    }
}
