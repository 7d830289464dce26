namespace Galtarix.VRS.Administration.Console.AboutBox
{
    partial class UserControlAboutBox
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private DevExpress.XtraEditors.LabelControl labelCopyright;
        private DevExpress.XtraEditors.MemoEdit memoEditFullCopyright;
        private DevExpress.XtraEditors.LabelControl labelLicenseLevel;
        private DevExpress.XtraEditors.LabelControl labelLicenseState;
        private DevExpress.XtraEditors.LabelControl labelProductVersion;
        private DevExpress.XtraEditors.LabelControl labelScanner;
        private DevExpress.XtraEditors.LabelControl labelVersionValue;
        private DevExpress.XtraEditors.LabelControl labelLevelValue;
        private DevExpress.XtraEditors.LabelControl labelStateValue;
        private DevExpress.XtraEditors.LabelControl labelScannerValue;
        private DevExpress.XtraEditors.LabelControl labelRegistration;
        private DevExpress.XtraEditors.LabelControl labelRegistrationValue;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserControlAboutBox));
            this.labelCopyright = new DevExpress.XtraEditors.LabelControl();
            this.memoEditFullCopyright = new DevExpress.XtraEditors.MemoEdit();
            this.labelLicenseLevel = new DevExpress.XtraEditors.LabelControl();
            this.labelLicenseState = new DevExpress.XtraEditors.LabelControl();
            this.labelProductVersion = new DevExpress.XtraEditors.LabelControl();
            this.labelScanner = new DevExpress.XtraEditors.LabelControl();
            this.labelVersionValue = new DevExpress.XtraEditors.LabelControl();
            this.labelLevelValue = new DevExpress.XtraEditors.LabelControl();
            this.labelStateValue = new DevExpress.XtraEditors.LabelControl();
            this.labelScannerValue = new DevExpress.XtraEditors.LabelControl();
            this.labelRegistration = new DevExpress.XtraEditors.LabelControl();
            this.labelRegistrationValue = new DevExpress.XtraEditors.LabelControl();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.memoEditFullCopyright.Properties)).BeginInit();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // labelCopyright
            // 
            this.labelCopyright.AccessibleDescription = null;
            this.labelCopyright.AccessibleName = null;
            resources.ApplyResources(this.labelCopyright, "labelCopyright");
            this.labelCopyright.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelCopyright.Appearance.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelCopyright.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelCopyright.Appearance.Options.UseBackColor = true;
            this.labelCopyright.Appearance.Options.UseFont = true;
            this.labelCopyright.Appearance.Options.UseForeColor = true;
            this.labelCopyright.Name = "labelCopyright";
            // 
            // memoEditFullCopyright
            // 
            resources.ApplyResources(this.memoEditFullCopyright, "memoEditFullCopyright");
            this.memoEditFullCopyright.BackgroundImage = null;
            this.memoEditFullCopyright.EditValue = null;
            this.memoEditFullCopyright.Name = "memoEditFullCopyright";
            this.memoEditFullCopyright.Properties.AccessibleDescription = null;
            this.memoEditFullCopyright.Properties.AccessibleName = null;
            this.memoEditFullCopyright.TabStop = false;
            // 
            // labelLicenseLevel
            // 
            this.labelLicenseLevel.AccessibleDescription = null;
            this.labelLicenseLevel.AccessibleName = null;
            resources.ApplyResources(this.labelLicenseLevel, "labelLicenseLevel");
            this.labelLicenseLevel.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelLicenseLevel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelLicenseLevel.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelLicenseLevel.Appearance.Options.UseBackColor = true;
            this.labelLicenseLevel.Appearance.Options.UseFont = true;
            this.labelLicenseLevel.Appearance.Options.UseForeColor = true;
            this.labelLicenseLevel.Name = "labelLicenseLevel";
            // 
            // labelLicenseState
            // 
            this.labelLicenseState.AccessibleDescription = null;
            this.labelLicenseState.AccessibleName = null;
            resources.ApplyResources(this.labelLicenseState, "labelLicenseState");
            this.labelLicenseState.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelLicenseState.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelLicenseState.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelLicenseState.Appearance.Options.UseBackColor = true;
            this.labelLicenseState.Appearance.Options.UseFont = true;
            this.labelLicenseState.Appearance.Options.UseForeColor = true;
            this.labelLicenseState.Name = "labelLicenseState";
            // 
            // labelProductVersion
            // 
            this.labelProductVersion.AccessibleDescription = null;
            this.labelProductVersion.AccessibleName = null;
            resources.ApplyResources(this.labelProductVersion, "labelProductVersion");
            this.labelProductVersion.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelProductVersion.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelProductVersion.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelProductVersion.Appearance.Options.UseBackColor = true;
            this.labelProductVersion.Appearance.Options.UseFont = true;
            this.labelProductVersion.Appearance.Options.UseForeColor = true;
            this.labelProductVersion.Name = "labelProductVersion";
            // 
            // labelScanner
            // 
            this.labelScanner.AccessibleDescription = null;
            this.labelScanner.AccessibleName = null;
            resources.ApplyResources(this.labelScanner, "labelScanner");
            this.labelScanner.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelScanner.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelScanner.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelScanner.Appearance.Options.UseBackColor = true;
            this.labelScanner.Appearance.Options.UseFont = true;
            this.labelScanner.Appearance.Options.UseForeColor = true;
            this.labelScanner.Name = "labelScanner";
            // 
            // labelVersionValue
            // 
            this.labelVersionValue.AccessibleDescription = null;
            this.labelVersionValue.AccessibleName = null;
            resources.ApplyResources(this.labelVersionValue, "labelVersionValue");
            this.labelVersionValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelVersionValue.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelVersionValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelVersionValue.Appearance.Options.UseBackColor = true;
            this.labelVersionValue.Appearance.Options.UseFont = true;
            this.labelVersionValue.Appearance.Options.UseForeColor = true;
            this.labelVersionValue.Name = "labelVersionValue";
            // 
            // labelLevelValue
            // 
            this.labelLevelValue.AccessibleDescription = null;
            this.labelLevelValue.AccessibleName = null;
            resources.ApplyResources(this.labelLevelValue, "labelLevelValue");
            this.labelLevelValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelLevelValue.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelLevelValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelLevelValue.Appearance.Options.UseBackColor = true;
            this.labelLevelValue.Appearance.Options.UseFont = true;
            this.labelLevelValue.Appearance.Options.UseForeColor = true;
            this.labelLevelValue.Name = "labelLevelValue";
            // 
            // labelStateValue
            // 
            this.labelStateValue.AccessibleDescription = null;
            this.labelStateValue.AccessibleName = null;
            resources.ApplyResources(this.labelStateValue, "labelStateValue");
            this.labelStateValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelStateValue.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelStateValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelStateValue.Appearance.Options.UseBackColor = true;
            this.labelStateValue.Appearance.Options.UseFont = true;
            this.labelStateValue.Appearance.Options.UseForeColor = true;
            this.labelStateValue.Name = "labelStateValue";
            // 
            // labelScannerValue
            // 
            this.labelScannerValue.AccessibleDescription = null;
            this.labelScannerValue.AccessibleName = null;
            resources.ApplyResources(this.labelScannerValue, "labelScannerValue");
            this.labelScannerValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelScannerValue.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelScannerValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelScannerValue.Appearance.Options.UseBackColor = true;
            this.labelScannerValue.Appearance.Options.UseFont = true;
            this.labelScannerValue.Appearance.Options.UseForeColor = true;
            this.labelScannerValue.Name = "labelScannerValue";
            // 
            // labelRegistration
            // 
            this.labelRegistration.AccessibleDescription = null;
            this.labelRegistration.AccessibleName = null;
            resources.ApplyResources(this.labelRegistration, "labelRegistration");
            this.labelRegistration.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelRegistration.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelRegistration.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelRegistration.Appearance.Options.UseBackColor = true;
            this.labelRegistration.Appearance.Options.UseFont = true;
            this.labelRegistration.Appearance.Options.UseForeColor = true;
            this.labelRegistration.Name = "labelRegistration";
            // 
            // labelRegistrationValue
            // 
            this.labelRegistrationValue.AccessibleDescription = null;
            this.labelRegistrationValue.AccessibleName = null;
            resources.ApplyResources(this.labelRegistrationValue, "labelRegistrationValue");
            this.labelRegistrationValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelRegistrationValue.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelRegistrationValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelRegistrationValue.Appearance.Options.UseBackColor = true;
            this.labelRegistrationValue.Appearance.Options.UseFont = true;
            this.labelRegistrationValue.Appearance.Options.UseForeColor = true;
            this.labelRegistrationValue.AutoEllipsis = true;
            this.labelRegistrationValue.Name = "labelRegistrationValue";
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AccessibleDescription = null;
            this.tableLayoutPanel1.AccessibleName = null;
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanel1.BackgroundImage = null;
            this.tableLayoutPanel1.Controls.Add(this.labelLicenseLevel, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelRegistrationValue, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelLevelValue, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelRegistration, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelLicenseState, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelScannerValue, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelStateValue, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelScanner, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelVersionValue, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelProductVersion, 0, 2);
            this.tableLayoutPanel1.Font = null;
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // UserControlAboutBox
            // 
            this.AccessibleDescription = null;
            this.AccessibleName = null;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.BackgroundImage = null;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.labelCopyright);
            this.Controls.Add(this.memoEditFullCopyright);
            this.Name = "UserControlAboutBox";
            this.VisibleChanged += new System.EventHandler(this.UserControlAboutBox_VisibleChanged);
            ((System.ComponentModel.ISupportInitialize)(this.memoEditFullCopyright.Properties)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
