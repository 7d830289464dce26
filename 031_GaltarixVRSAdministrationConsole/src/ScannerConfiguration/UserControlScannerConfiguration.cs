using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.VRS.Administration.Console.Tools;

namespace Galtarix.VRS.Administration.Console.ScannerConfiguration
{
    /// <summary>Asks the main window to close.</summary>
    public delegate void CloseDialog();

    /// <summary>Asks the main window for the help of a part of this panel.</summary>
    public delegate void ShowHelp(string childWindow);

    /// <summary>
    /// The scanner configuration panel: lists the scanner models of the installation's
    /// SetScan.ini (one section per model, with an optional Manufacturer key) and makes one of
    /// them the selected scanner.
    /// </summary>
    public class UserControlScannerConfiguration : XtraUserControl
    {
        public CloseDialog closeDialog;
        public ShowHelp showHelp;

        private readonly LabelControl labelSelected = new LabelControl();
        private readonly ListBox listScanners = new ListBox();
        private readonly SimpleButton simpleButtonSetDefault = new SimpleButton();
        private readonly SimpleButton simpleButtonSources = new SimpleButton();
        private Dictionary<string, string> m_Scanners = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public UserControlScannerConfiguration()
        {
            labelSelected.AutoSize = true;
            labelSelected.Location = new Point(8, 8);
            Controls.Add(labelSelected);

            listScanners.Name = "listScanners";
            listScanners.SetBounds(8, 32, 380, 200);
            listScanners.DoubleClick += simpleButtonSetDefault_Click;
            Controls.Add(listScanners);

            simpleButtonSetDefault.Text = "&Set as default";
            simpleButtonSetDefault.Name = "simpleButtonSetDefault";
            simpleButtonSetDefault.SetBounds(400, 32, 130, 26);
            simpleButtonSetDefault.Click += simpleButtonSetDefault_Click;
            Controls.Add(simpleButtonSetDefault);

            simpleButtonSources.Text = "Paper &sources...";
            simpleButtonSources.SetBounds(400, 66, 130, 26);
            simpleButtonSources.Click += (s, e) => { if (showHelp != null) showHelp("ConfigureSources"); };
            Controls.Add(simpleButtonSources);
        }

        /// <summary>Set once a scanner has been made the default, until the main window clears it.</summary>
        public bool NewDefaultScanner { get; set; }

        public bool RunFromCapture { get; set; }

        public StartupSource StartupSource { get; set; }

        public bool Scanner { get; set; }

        public string CurrentOEMName { get; set; }

        /// <summary>The models of the installation's SetScan.ini, with their manufacturers.</summary>
        public static Dictionary<string, string> ReadScannerList(string setScanIni)
        {
            Dictionary<string, string> scanners = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            if (!File.Exists(setScanIni))
            {
                return scanners;
            }

            string section = null;
            foreach (string rawLine in File.ReadAllLines(setScanIni))
            {
                string line = rawLine.Trim();
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    section = line.Substring(1, line.Length - 2).Trim();
                    scanners[section] = string.Empty;
                }
                else if (section != null && line.StartsWith("Manufacturer=", StringComparison.OrdinalIgnoreCase))
                {
                    scanners[section] = line.Substring("Manufacturer=".Length).Trim();
                }
            }
            return scanners;
        }

        public void LoadScannerInformation()
        {
            RefreshScannerList();
        }

        public void RefreshScannerList()
        {
            m_Scanners = ReadScannerList(Path.Combine(Utilities.InstallationDirectory, AdminConsoleUtils.c_SetScanIni));
            listScanners.Items.Clear();
            foreach (string name in m_Scanners.Keys)
            {
                listScanners.Items.Add(name);
            }

            string selected = Utilities.GetScannerID();
            labelSelected.Text = "Default scanner: " + (string.IsNullOrEmpty(selected) ? "(none)" : selected);
            listScanners.SelectedItem = m_Scanners.ContainsKey(selected) ? selected : null;
        }

        /// <summary>Makes the scanner chosen in the list the default (the Next step of an installer run).</summary>
        public void ConfigureScanner()
        {
            if (listScanners.SelectedItem != null)
            {
                ConfigureScanner((string)listScanners.SelectedItem);
            }
        }

        /// <summary>
        /// Makes the named model the selected scanner and records it in ScannerConfig.xml. 0 on
        /// success, 1 when the installation has no such model.
        /// </summary>
        public int ConfigureScanner(string scannerName)
        {
            if (m_Scanners.Count == 0)
            {
                m_Scanners = ReadScannerList(Path.Combine(Utilities.InstallationDirectory, AdminConsoleUtils.c_SetScanIni));
            }

            string manufacturer;
            if (string.IsNullOrEmpty(scannerName) || !m_Scanners.TryGetValue(scannerName, out manufacturer))
            {
                return 1;
            }

            // The model is recorded as the installation names it.
            foreach (string name in m_Scanners.Keys)
            {
                if (string.Equals(name, scannerName, StringComparison.OrdinalIgnoreCase))
                {
                    scannerName = name;
                }
            }

            Utilities.SetConfigParamString(Utilities.CondorCategoryScannerID, Utilities.c_Selected, scannerName);
            using (ScannerConfigUtility utility = new ScannerConfigUtility())
            {
                ScannerConfig config = utility.Load();
                config.Configured = true;
                config.ManufacturerSelected = manufacturer;
                utility.Save(config);
            }

            NewDefaultScanner = true;
            return 0;
        }

        /// <summary>
        /// Makes the chosen scanner the default. Started from Capture (App_Copy), where this is the
        /// dialog's OK, the dialog then closes.
        /// </summary>
        public void simpleButtonSetDefault_Click(object sender, EventArgs e)
        {
            ConfigureScanner();
            RefreshScannerList();
            if (StartupSource == StartupSource.App_Copy && NewDefaultScanner && closeDialog != null)
            {
                closeDialog();
            }
        }

        /// <summary>The selection is saved as soon as it is made; nothing is left to save.</summary>
        public void SaveSettings()
        {
        }
    }
}
