/*
 * Hosts the administration console as one dialog: a vertical bar of nine section buttons on the
 * left and nine section panels stacked in one container on the right, with only one panel visible
 * at a time. The caller must assign StartupOptions before the form loads, because Load,
 * BarItemSetup, LayoutForm and the close handlers all branch on its Source and flags. On Load,
 * saved settings are restored and BarItemSetup decides which buttons are visible and which is
 * clicked first. Each button click stores the chosen section in m_AdminSection and calls
 * LayoutForm, which reruns SetPanelAccess, hides every panel and then shows the chosen one after
 * feeding it data from the licensing panel. CloseMainDialog shuts down the panels and the service
 * proxy, saves all settings and closes the form. The Silent* methods let a caller drive licensing,
 * scanner setup and registration through the same panels without clicking.
 */
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraBars;
using DevExpress.XtraEditors;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Galtarix.VRS.Administration.Console.AboutBox;
using Galtarix.VRS.Administration.Console.AutoProfile;
using Galtarix.VRS.Administration.Console.DeviceHealth;
using Galtarix.VRS.Administration.Console.Exceptions;
using Galtarix.VRS.Administration.Console.Licensing;
using Galtarix.VRS.Administration.Console.Preferences;
using Galtarix.VRS.Administration.Console.ProfileManager;
using Galtarix.VRS.Administration.Console.Registration;
using Galtarix.VRS.Administration.Console.ScannerConfiguration;
using Galtarix.VRS.Administration.Console.Tools;
using Galtarix.VRS.Administration.Console.VRSRepository;

namespace Galtarix.VRS.Administration.Console
{
    /// <summary>
    /// Summary description for AdminDialog.
    /// </summary>
    public class AdminDialog : XtraForm
    {
        /// <summary>
        /// Launch context. Load, BarItemSetup, LayoutForm, VRSIsRunning and the close handlers read
        /// it, so it has to be assigned through StartupOptions before the form is shown.
        /// </summary>
        private AppStartupOptions m_StartupOptions;
        /// <summary>
        /// Set once in the constructor from Utilities.GetInstallationType. It is passed to the
        /// service proxy and to the profile manager, licensing, preferences and about panels, and a
        /// Workstation value forces m_DisablePublish on.
        /// </summary>
        private InstallationType m_InstallType;
        private HelpManager m_helpManager;
        private OEMResourceManager m_OEMResourceManager;
        /// <summary>
        /// Created and initialized in the constructor with the installation type, and terminated in
        /// CloseMainDialog before settings are saved.
        /// </summary>
        VRSRepositoryServiceProxy m_TheServiceProxy;
        /// <summary>
        /// Written as an out value by Utilities.CheckVRSAccess in SetPanelAccess. It only has an
        /// effect when that call returns true, and then it disables four section buttons.
        /// </summary>
        private bool m_DisableAll;
        /// <summary>
        /// Recomputed on every SetPanelAccess pass: CheckVRSAccess assigns it first, then it is
        /// forced true by an installed KC, an OEM-only install or a Workstation install. LayoutForm
        /// passes the result to the profile manager.
        /// </summary>
        private bool m_DisablePublish;
        /// <summary>
        /// Set by the Close button handler. FormClosing only asks the registration panel whether it
        /// may close when this is false.
        /// </summary>
        private bool m_CloseDialog;
        /// <summary>
        /// Currently shown section. It starts as About, drives LayoutForm, help topics, Refresh and
        /// Close behaviour, and is saved by name as the last-used tab.
        /// </summary>
        private AdminConsolePanel m_AdminSection = AdminConsolePanel.About;
        #region MemberVariables

        /// <summary>
        /// Owns the bar manager, the tooltip controller and the default look-and-feel created in
        /// InitializeComponent, and Dispose releases them through it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Owns the nine section bar items. Its main menu is barSections, which docks into
        /// barDockSections.
        /// </summary>
        private DevExpress.XtraBars.BarManager barManager;
        private DevExpress.XtraBars.Bar barSections;
        private DevExpress.XtraBars.BarDockControl barDockControlTop;
        private DevExpress.XtraBars.BarDockControl barDockControlBottom;
        private DevExpress.XtraBars.BarDockControl barDockControlLeft;
        private DevExpress.XtraBars.BarDockControl barDockControlRight;
        /// <summary>
        /// Vertical standalone dock that shows the section bar. Its Resize event calls ResizeForm,
        /// so the rest of the form follows the bar's width.
        /// </summary>
        private DevExpress.XtraBars.StandaloneBarDockControl barDockSections;
        private DevExpress.XtraEditors.PanelControl panelSections;
        private DevExpress.XtraEditors.SimpleButton buttonHelp;
        /// <summary>
        /// Like the other eight section buttons, this one is check-style and has GroupIndex 1 in
        /// the designer, which groups their pressed state.
        /// </summary>
        private DevExpress.XtraBars.BarLargeButtonItem barExceptions;        
        private DevExpress.XtraEditors.SimpleButton buttonClose;
        private DevExpress.XtraBars.BarLargeButtonItem barScannerConfiguration;
        private DevExpress.XtraBars.BarLargeButtonItem barDeviceHealth;
        private DevExpress.XtraBars.BarLargeButtonItem barLicensing;
        private DevExpress.XtraBars.BarLargeButtonItem barPreferences;
        private DevExpress.XtraBars.BarLargeButtonItem barProfiles;
        private DevExpress.XtraBars.BarLargeButtonItem barAutoProfiling;
        private DevExpress.XtraBars.BarLargeButtonItem barRegister;
        private DevExpress.XtraBars.BarLargeButtonItem barAbout;
        private DevExpress.Utils.ToolTipController toolTipAdminConsole;
        private DevExpress.XtraEditors.SimpleButton buttonRefresh;
        /// <summary>
        /// Right-hand area that holds the header and the section panels. ResizeForm places it next
        /// to panelSections and aligns the bottom buttons to its right edge.
        /// </summary>
        private DevExpress.XtraEditors.PanelControl panelControl5;
        /// <summary>
        /// Container in which all nine section user controls are stacked. LayoutForm makes exactly
        /// one of them visible.
        /// </summary>
        private DevExpress.XtraEditors.PanelControl panelControl4;
        private Exceptions.UserControlVrsExceptions userControlVrsExceptions;
        private ProfileManager.UserControlProfileManager userControlProfileManager;
        private ScannerConfiguration.UserControlScannerConfiguration userControlScannerConfiguration;
        private DeviceHealth.UserControlDeviceHealth userControlDeviceHealth;
        private Licensing.UserControlLicensing userControlLicensing;
        private Preferences.UserControlVrsPreferences userControlVrsPreferences;
        private AutoProfile.UserControlAutoProfiling userControlAutoProfiling;
        private Registration.UserControlRegistration userControlRegistration;
        private AboutBox.UserControlAboutBox userControlAboutBox;
        private DevExpress.XtraEditors.PanelControl panelControl3;
        private DevExpress.XtraEditors.PanelControl panelControl1;
        /// <summary>
        /// Section header text. LayoutForm sets it for each section, and the Refresh handler
        /// rewrites it for Device Health.
        /// </summary>
        protected DevExpress.XtraEditors.LabelControl labelSectionDescription;
        protected System.Windows.Forms.PictureBox picSectionIcon;
        /// <summary>
        /// Skin is set from the last used theme, or from the OEM default theme when no theme was
        /// saved.
        /// </summary>
        private DevExpress.LookAndFeel.DefaultLookAndFeel defaultLookAndFeel;
        /// <summary>
        /// Shown only for the App_Copy scanner configuration layout. Its click is forwarded to the
        /// scanner panel's set-default handler.
        /// </summary>
        private DevExpress.XtraEditors.SimpleButton ButtonOK;

        #endregion

        #region Constuctor
        public AdminDialog()
        {
            // Required for Windows Form Designer support
            InitializeComponent();

            // Initialize the help system
            this.HelpManager = HelpManager.CreateInstance();
            // OEM resources come from the VACInvoker instance. They must be in place before help
            // is initialized and before Load reads DefaultThemeName.
            this.OEMResourceManager = VACInvoker.GetInstance().OEMResources;
            // Hands the OEM resources to the help system before any help topic can be requested.
            HelpManager.Initialize(this.OEMResourceManager);

            // Check VRS Repository Installation level
            m_InstallType = Utilities.GetInstallationType();
            Utilities.KCInstalled();

            // Initialize the VRS Repository service
            this.TheServiceProxy = VRSRepositoryServiceProxy.CreateInstance();
            // The proxy needs the installation type read just above, so these two steps must stay
            // in this order.
            this.TheServiceProxy.Initialize(m_InstallType);

            // Check to see if the VRS Shared folder exists, and create it if it does not exist
            String tmpPath = Utilities.SharedLocalFolder;
            // A null or empty shared-folder path skips creation entirely. Otherwise
            // CreateDirectory also builds any missing parent folders.
            if (!String.IsNullOrEmpty(tmpPath))
            {
                if (!Directory.Exists(tmpPath))
                {
                    Directory.CreateDirectory(tmpPath);
                }
            }
        }
        #endregion

        #region Properties
        public HelpManager HelpManager
        {
            get { return this.m_helpManager; }
            set { this.m_helpManager = value; }
        }

        public OEMResourceManager OEMResourceManager
        {
            get { return this.m_OEMResourceManager; }
            set { this.m_OEMResourceManager = value; }
        }

        public VRSRepositoryServiceProxy TheServiceProxy
        {
            get { return this.m_TheServiceProxy; }
            set { this.m_TheServiceProxy = value; }
        }

        /// <summary>
        /// Must be assigned before Show, because AdminDialog_Load branches on Source right away.
        /// </summary>
        public AppStartupOptions StartupOptions
        {
            get { return this.m_StartupOptions; }
            set { this.m_StartupOptions = value; }
        }

        /// <summary>
        /// Launching from VRS exceptions or profiles counts as VRS running without any check. For
        /// every other source, Utilities.IsVrsActive is queried, and it is only called in that case
        /// because || short-circuits. A true value locks the scanner configuration section.
        /// </summary>
        private bool VRSIsRunning
        {
            get
            {
                return (this.m_StartupOptions.Source == StartupSource.VRS_Exceptions)
                    || (this.m_StartupOptions.Source == StartupSource.VRS_Profiles)
                    || Utilities.IsVrsActive();
            }
        }

        #endregion

        #region Public methods
        /// <summary>
        /// Passes through the licensing panel's DeactivateNow result. -1 means no licensing panel
        /// was available.
        /// </summary>
        public int SilentDeactivate()
        {
            if (this.userControlLicensing != null)
            {
                return this.userControlLicensing.DeactivateNow();
            }
            return -1;
        }

        /// <summary>
        /// Runs scanner configuration for the given scanner name through the scanner panel and
        /// returns its result, or -1 when that panel is absent.
        /// </summary>
        public int SilentScannerConfigure(String defaultScanner)
        {
            if (this.userControlScannerConfiguration != null)
            {
                return this.userControlScannerConfiguration.ConfigureScanner(defaultScanner);
            }
            return -1;
        }

        /// <summary>
        /// Applies the saved skin the same way Load does, falling back to the OEM default theme
        /// when none was saved, and only then toggles demo mode. The config utility stays open
        /// until the toggle returns.
        /// </summary>
        public int SilentToggleDemoMode()
        {
            using (AdminConfigUtility adminUtility = new AdminConfigUtility())
            {
                String lastUsedTheme = adminUtility.Load().LastUsedTheme;
                if (String.IsNullOrEmpty(lastUsedTheme))
                {
                    lastUsedTheme = m_OEMResourceManager.DefaultThemeName;
                }
                defaultLookAndFeel.LookAndFeel.SetSkinStyle(lastUsedTheme);

                return (this.userControlLicensing != null) ? this.userControlLicensing.ToggleDemoMode() : -1;
            }
        }

        /// <summary>
        /// Checks only the registration panel. It then passes the licensing panel's LicenseManager
        /// to RegisterCorporateCode, so both panels use the same license manager. -1 means the
        /// registration panel was absent.
        /// </summary>
        public int SilentRegisterOEM(String regName, String regCode)
        {
            if (this.userControlRegistration != null)
            {
                return this.userControlRegistration.RegisterCorporateCode(regName, regCode, this.userControlLicensing.LicenseManager);
            }
            return -1;
        }

        /// <summary>
        /// Picks the help topic from m_AdminSection. childWindow only matters in Scanner
        /// Configuration, where the scanner panel calls this through its showHelp delegate.
        /// Failures are shown in a message box and written to the event log instead of propagating
        /// to the button or F1 handlers.
        /// </summary>
        public void ShowAdminConsoleHelp(string childWindow)
        {
            try
            {
                // Topics are shown through HelpManager.GetInstance(), the instance the constructor
                // created and initialized.
                switch (m_AdminSection)
                {
                    case AdminConsolePanel.Registration:
                        HelpManager.GetInstance().ShowHelp(HelpID.Registration);
                        break;
                    case AdminConsolePanel.AutoProfiling:
                        HelpManager.GetInstance().ShowHelp(HelpID.AutoProfiling);
                        break;
                    case AdminConsolePanel.DeviceHealth:
                        HelpManager.GetInstance().ShowHelp(HelpID.DeviceHealth);
                        break;
                    case AdminConsolePanel.Licensing:
                        HelpManager.GetInstance().ShowHelp(HelpID.Licensing);
                        break;
                    case AdminConsolePanel.Preferences:
                        HelpManager.GetInstance().ShowHelp(HelpID.Preferences);
                        break;
                    case AdminConsolePanel.ProfileManager:
                        HelpManager.GetInstance().ShowHelp(HelpID.ProfileManager);
                        break;
                    case AdminConsolePanel.ScannerConfiguration:
                        // childWindow is compared exactly and case-sensitively. For example
                        // "SourceProperties" opens the paper source properties topic, while
                        // "sourceproperties", an empty value or any other text falls back to the
                        // general scanner configuration topic.
                        if (String.IsNullOrEmpty(childWindow))
                        {
                            HelpManager.GetInstance().ShowHelp(HelpID.ScannerConfiguration);
                        }
                        else if (childWindow.Equals("ConfigureSources"))
                        {
                            HelpManager.GetInstance().ShowHelp(HelpID.ConfigurePaperSources);
                        }
                        else if (childWindow.Equals("SourceProperties"))
                        {
                            HelpManager.GetInstance().ShowHelp(HelpID.PaperSourceProperties);
                        }
                        else
                        {
                            HelpManager.GetInstance().ShowHelp(HelpID.ScannerConfiguration);
                        }
                        break;
                    case AdminConsolePanel.VRS_Settings:
                        HelpManager.GetInstance().ShowHelp(HelpID.VrsExceptions);
                        break;
                    case AdminConsolePanel.About:
                        HelpManager.GetInstance().ShowHelp(HelpID.About);
                        break;
                    // Any section without its own case, ProfileManager aside, opens the general
                    // help topics.
                    default:
                        HelpManager.GetInstance().ShowHelp(HelpID.HelpTopics);
                        break;
                }
            }
            catch (Exception x)
            {
                Utilities.ShowError(this, x.Message, Galtarix.VRS.Administration.Console.Properties.Resources.ApplicationName);
                Utilities.WriteToEventLog("Galtarix VRS Administration Console", x.Message, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Terminates the profile manager, device health and auto profiling panels and the service
        /// proxy, then saves settings. Any exception is reported and logged, and the method returns
        /// without closing, so the dialog stays open. It is also hooked as the closeDialog delegate
        /// of the scanner and registration panels.
        /// </summary>
        public void CloseMainDialog()
        {
            try
            {
                this.userControlProfileManager.Terminate();
                this.userControlDeviceHealth.Terminate();
                this.userControlAutoProfiling.Terminate();
                this.TheServiceProxy.Terminate();

                // Saving runs after the panels are terminated, so the state they hold at shutdown
                // is what gets written.
                SaveSettings();
            }
            catch (Exception x)
            {
                Utilities.ShowError(this, x.Message, Galtarix.VRS.Administration.Console.Properties.Resources.ApplicationName);
                Utilities.WriteToEventLog("Galtarix VRS Administration Console", x.Message, EventLogEntryType.Error);
                return;
            }

            // Close raises FormClosing, where m_CloseDialog decides whether the registration panel
            // is asked again.
            Close();
        }

        /// <summary>
        /// Hooked as the Preferences panel's updateNow delegate. Both downloads use the profile
        /// manager's current default scanner, with profiles first and then training data for that
        /// same scanner. With no default scanner, nothing is downloaded and an error is shown and
        /// logged.
        /// </summary>
        public void UpdateNow()
        {
            if (!String.IsNullOrEmpty(this.userControlProfileManager.CurrentDefaultScanner))
            {
                this.userControlProfileManager.DownloadProfiles();
                this.userControlAutoProfiling.DownloadTrainingData(this.userControlProfileManager.CurrentDefaultScanner);
            }
            else
            {
                Utilities.ShowError(this, Galtarix.VRS.Administration.Console.Properties.Resources.Error_SharedProfilesDownload, Galtarix.VRS.Administration.Console.Properties.Resources.Caption_SharedProfilesDownload);
                Utilities.WriteToEventLog("Galtarix VRS Repository", Galtarix.VRS.Administration.Console.Properties.Resources.Error_SharedProfilesDownload, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Recomputes the Enabled state and tooltip of the section buttons from demo mode, license
        /// state, installation type, VRS access and whether VRS is running. It runs from
        /// BarItemSetup, at the start of every LayoutForm, and through the setPanelAccess delegates
        /// of the licensing and preferences panels. The previous cursor is restored at the end.
        /// </summary>
        public void SetPanelAccess()
        {
            Cursor saveCursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;

            bool isDemoMode = Utilities.VRSEliteDemoMode;

            // Auto profiling and device health are disabled only when the install is OEM-only,
            // demo mode is off and the license state is known. For example, an OEM-only install
            // with demo off and state UNKNOWN keeps both enabled.
            if (this.userControlLicensing.OEMOnlyInstall && !isDemoMode && (this.userControlLicensing.CurrentLicenseState.TheLicenseState != TheLicenseState.UNKNOWN))
            {
                this.barAutoProfiling.Enabled = false;
                this.barDeviceHealth.Enabled = false;

                SetSuperTip(barAutoProfiling, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_UpgradeToElite);
                SetSuperTip(barDeviceHealth, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_UpgradeToElite);
            }
            else
            {
                this.barAutoProfiling.Enabled = true;
                this.barDeviceHealth.Enabled = true;

                SetSuperTip(barAutoProfiling, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_AutoProfileEnabled);
                SetSuperTip(barDeviceHealth, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_DeviceHealthEnabled);
            }

            // Demo mode disables the licensing section. Otherwise it is enabled again, because
            // every pass resets it.
            if (isDemoMode)
            {
                this.barLicensing.Enabled = false;

                SetSuperTip(barLicensing, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_LicensingDisabled);
            }
            else
            {
                this.barLicensing.Enabled = true;

                SetSuperTip(barLicensing, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_LicensingEnabled);
            }

            // An OEM upgrade disables registration. Visibility is handled separately in
            // BarItemSetup.
            if (this.userControlLicensing.OEMUpgrade)
            {
                this.barRegister.Enabled = false;

                SetSuperTip(barRegister, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_RegisterDisabled);
            }
            else
            {
                this.barRegister.Enabled = true;

                SetSuperTip(barRegister, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_RegisterEnabled);
            }

            // Non-OEM installs fill the About format with "Elite", and OEM-only installs fill it
            // with an empty string. LayoutForm builds the same text for the About header.
            String aboutBoxTitle = String.Format(Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_About, (this.userControlLicensing.OEMOnlyInstall ? String.Empty : "Elite"));
            SetSuperTip(barAbout, aboutBoxTitle);

            // This block runs after the license-based settings above, so a true m_DisableAll
            // overrides them. It turns off preferences, profiles, auto profiling and licensing
            // even where they were just enabled.
            if (Utilities.CheckVRSAccess(out m_DisableAll, out m_DisablePublish))
            {
                if (m_DisableAll)
                {
                    this.barPreferences.Enabled = false;
                    this.barProfiles.Enabled = false;
                    this.barAutoProfiling.Enabled = false;
                    this.barLicensing.Enabled = false;
                }
            }

            // These two lines can only raise m_DisablePublish to true. They never clear what
            // CheckVRSAccess set.
            if (Utilities.IsKCInstalled) m_DisablePublish = true;

            if (this.userControlLicensing.OEMOnlyInstall || (this.m_InstallType == InstallationType.Workstation)) m_DisablePublish = true;

            // The scanner button is disabled while VRS is running, and its tooltip switches to the
            // running warning. The click handler makes the same check again.
            if (this.VRSIsRunning)
            {
                this.barScannerConfiguration.Enabled = false;

                SetSuperTip(barScannerConfiguration, Galtarix.VRS.Administration.Console.Properties.Resources.Warning_GaltarixVrsRunning);
            }
            else
            {
                this.barScannerConfiguration.Enabled = true;

                SetSuperTip(barScannerConfiguration, Galtarix.VRS.Administration.Console.Properties.Resources.Tooltip_ScannerConfigurationEnabled);
            }

            Cursor.Current = saveCursor;
        }

        /// <summary>
        /// Hooked as the registration panel's updateLicenseState delegate, and forwards both flags
        /// to the licensing panel's current license state.
        /// </summary>
        public void UpdateLicenseState(bool updateState, bool showDialogs)
        {
            this.userControlLicensing.CurrentLicenseState.UpdateLicenseState(updateState, showDialogs, null);
        }
        #endregion

        #region Event Handlers

        /// <summary>
        /// The launch source decides skinning and TopMost, then saved settings are restored,
        /// BarItemSetup picks the first section and the layout is sized. Clicking the chosen button
        /// last routes the first section through the same handler and LayoutForm path as a user
        /// click.
        /// </summary>
        private void AdminDialog_Load(object sender, EventArgs e)
        {
            // Only these six sources apply the saved skin. VRS_Exceptions and VRS_Profiles keep
            // the skin already in effect.
            if ((this.m_StartupOptions.Source == StartupSource.App)
                    || (this.m_StartupOptions.Source == StartupSource.Deactivate)
                    || (this.m_StartupOptions.Source == StartupSource.Upgrade)
                    || (this.m_StartupOptions.Source == StartupSource.App_Copy)
                    || (this.m_StartupOptions.Source == StartupSource.ScannerSetup)
                    || (this.m_StartupOptions.Source == StartupSource.VRS_Menu))
            {
                // set skin style
                using (AdminConfigUtility adminUtility = new AdminConfigUtility())
                {
                    String lastUsedTheme = adminUtility.Load().LastUsedTheme;
                    if (String.IsNullOrEmpty(lastUsedTheme))
                    {
                        lastUsedTheme = m_OEMResourceManager.DefaultThemeName;
                    }           
                    defaultLookAndFeel.LookAndFeel.SetSkinStyle(lastUsedTheme);

                    // Only launches from the application or the VRS menu keep the dialog on top of
                    // other windows.
                    if ((this.m_StartupOptions.Source == StartupSource.App) || (this.m_StartupOptions.Source == StartupSource.VRS_Menu))
                    {
                        TopMost = true;
                    }
                }
            }

            // LoadSettings comes first so the panels have their stored settings before
            // BarItemSetup and SetPanelAccess query the licensing panel.
            LoadSettings();

            BarLargeButtonItem SelectPanel = BarItemSetup();
            // Width is computed after LoadSettings, which keeps the designer width and restores
            // only position and height.
            ResizeForm();

            // With the Deactivate option, the form is hidden, but the first section is still
            // clicked and laid out below.
            if (this.m_StartupOptions.Deactivate)
            {
                Hide();
            }

            // Click first panel
            SelectPanel.PerformClick();
        }

        /// <summary>
        /// Like each section handler below, this records the section and then lets LayoutForm
        /// rebuild the right-hand side.
        /// </summary>
        private void barExceptions_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            m_AdminSection = AdminConsolePanel.VRS_Settings;
            LayoutForm();
        }

        /// <summary>
        /// While VRS is running, scanner configuration is refused. A launch from the application
        /// closes the whole dialog, and any other launch falls back to About. The pressed state is
        /// moved by hand from the scanner button to About so the bar matches the panel shown.
        /// </summary>
        private void barScannerConfiguration_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            if (VRSIsRunning)
            {
                Utilities.ShowWarning(this, Galtarix.VRS.Administration.Console.Properties.Resources.Warning_GaltarixVrsRunning, Galtarix.VRS.Administration.Console.Properties.Resources.Caption_GaltarixVrsRunning);

                // Exit the form if opened from the application
                // Otherwise just bring up the About panel
                if (StartupSource.App == m_StartupOptions.Source)
                {
                    CloseMainDialog();
                    // Returns without LayoutForm, because the dialog is closing, or stays as it
                    // was if CloseMainDialog reported an error.
                    return;
                }
                else
                {
                    m_AdminSection = AdminConsolePanel.About;
                    this.barScannerConfiguration.Down = false;
                    this.barAbout.Down = true;
                }
            }
            else
            {
                m_AdminSection = AdminConsolePanel.ScannerConfiguration;
            }
            LayoutForm();
        }

        private void barDeviceHealth_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            m_AdminSection = AdminConsolePanel.DeviceHealth;
            LayoutForm();
        }

        private void barLicensing_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            m_AdminSection = AdminConsolePanel.Licensing;
            LayoutForm();
        }

        private void barPreferences_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            m_AdminSection = AdminConsolePanel.Preferences;
            LayoutForm();
        }

        private void barProfiles_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            m_AdminSection = AdminConsolePanel.ProfileManager;
            LayoutForm();
        }

        private void barAutoProfiling_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            m_AdminSection = AdminConsolePanel.AutoProfiling;
            LayoutForm();
        }

        private void barRegister_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            m_AdminSection = AdminConsolePanel.Registration;
            LayoutForm();
        }

        private void barAbout_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            m_AdminSection = AdminConsolePanel.About;
            LayoutForm();
        }

        /// <summary>
        /// Closing is allowed by default, and some sections can veto it. Scanner Configuration
        /// launched from the app applies the configuration first. Licensing launched from the app
        /// closes if the panel allows it, or else if an activation attempt succeeds. Registration
        /// from the VRS menu asks the registration panel. For example, if Licensing refuses the
        /// close but TryLicenseActivate returns true, the dialog still closes.
        /// </summary>
        private void buttonClose_Click(object sender, EventArgs e)
        {
            m_CloseDialog = true;

            switch (m_AdminSection)
            {
                case AdminConsolePanel.ScannerConfiguration:
                    if (this.m_StartupOptions.Source == StartupSource.App)
                    {
                        this.userControlScannerConfiguration.ConfigureScanner();
                    }
                    break;
                case AdminConsolePanel.Licensing:
                    if (StartupSource.App == this.m_StartupOptions.Source)
                    {
                        m_CloseDialog = this.userControlLicensing.AllowLicenseDialogClose();
                        if (!m_CloseDialog)
                        {
                            m_CloseDialog = this.userControlLicensing.TryLicenseActivate(sender, e);
                        }
                    }
                    break;
                case AdminConsolePanel.Registration:
                    if (StartupSource.VRS_Menu == this.m_StartupOptions.Source)
                    {
                        m_CloseDialog = this.userControlRegistration.AllowRegistrationClose();
                    }
                    break;
                default:
                    m_CloseDialog = true;
                    break;
            }

            // Check if the caller wants to see Success dialog 
            if ((this.m_StartupOptions.Source != StartupSource.App) && (this.userControlLicensing != null) && this.userControlLicensing.ShowSuccessOnExit)
            {
                this.userControlLicensing.ShowActivationSuccess(this);
            }

            if (m_CloseDialog)
            {
                CloseMainDialog();
            }
        }

        /// <summary>
        /// Acts as the scanner panel's set-default button, with this form as the sender.
        /// </summary>
        private void buttonOK_Click(object sender, EventArgs e)
        {
            this.userControlScannerConfiguration.simpleButtonSetDefault_Click(this, new EventArgs());
        }

        /// <summary>
        /// Only Scanner Configuration and Device Health do anything here, and LayoutForm hides the
        /// button in the other sections. For Device Health, the refreshed data is put after ": "
        /// into the header format.
        /// </summary>
        private void buttonRefresh_Click(object sender, EventArgs e)
        {
            switch (m_AdminSection)
            {
                case AdminConsolePanel.ScannerConfiguration:
                    this.userControlScannerConfiguration.RefreshScannerList();
                    break;
                case AdminConsolePanel.DeviceHealth:
                    this.labelSectionDescription.Text = String.Format(Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_DeviceHealth, ": " + this.userControlDeviceHealth.RefreshData());
                    break;
                default:
                    break;
            }
        }

        private void buttonHelp_Click(object sender, EventArgs e)
        {
            ShowAdminConsoleHelp(string.Empty);
        }

        /// <summary>
        /// KeyPreview lets the form see F1 first. Marking the event handled stops it from also
        /// reaching parent handlers.
        /// </summary>
        private void AdminDialog_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            ShowAdminConsoleHelp(string.Empty);
            hlpevent.Handled = true;
        }

        /// <summary>
        /// When the section bar changes width, the buttons and form width are recomputed, and
        /// layout is suspended so the moves apply as one.
        /// </summary>
        private void barDockSections_Resize(object sender, EventArgs e)
        {
            this.SuspendLayout();

            ResizeForm();
            
            this.ResumeLayout();
        }

        /// <summary>
        /// Only user-initiated closes that did not come through the Close button's own decision are
        /// checked, and only the registration panel launched from the VRS menu can cancel them.
        /// Other close reasons always proceed.
        /// </summary>
        private void AdminDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                if (!m_CloseDialog)
                {
                    switch(m_AdminSection)
                    {
                        case AdminConsolePanel.Registration:
                            if (StartupSource.VRS_Menu == this.m_StartupOptions.Source)
                            {
                                e.Cancel = !this.userControlRegistration.AllowRegistrationClose();
                            }
                            break;
                        default:
                            break;
                    }
                }
            }
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Sets the visibility of all nine section buttons for the launch source and returns the
        /// button to click first. barPreferences serves as the "no source-specific choice" value,
        /// which the last-used-tab lookup at the end then replaces.
        /// </summary>
        private BarLargeButtonItem BarItemSetup()
        {
            BarLargeButtonItem SelectPanel = this.barPreferences;

            this.barProfiles.Visibility = BarItemVisibility.Never;

            this.barExceptions.Visibility = BarItemVisibility.Always;
            this.barAutoProfiling.Visibility = BarItemVisibility.Always;
            this.barDeviceHealth.Visibility = BarItemVisibility.Always;
            this.barLicensing.Visibility = BarItemVisibility.Always;
            this.barScannerConfiguration.Visibility = BarItemVisibility.Always;
            this.barPreferences.Visibility = BarItemVisibility.Always;
            this.barAbout.Visibility = BarItemVisibility.Always;

            // Hide it for /UPGRADE OEM mode, for non-OEM installs, or if license mode is unknown.
            bool hideRegistration = userControlLicensing.OEMUpgrade | (!userControlLicensing.OEMOnlyInstall) |
                                    (this.userControlLicensing.CurrentLicenseState.TheLicenseState == TheLicenseState.UNKNOWN);
            this.barRegister.Visibility = hideRegistration ? BarItemVisibility.Never : BarItemVisibility.Always;

            // SetPanelAccess runs before the source-specific choices, so the Enabled values used
            // by the last-used-tab fallback below are current.
            SetPanelAccess();

            // Deactivate keeps the full set chosen above and goes on to the last-used-tab choice.
            // Every other source starts from all hidden and shows only its own sections.
            if (m_StartupOptions.Source != StartupSource.Deactivate)
            {
                this.barExceptions.Visibility = BarItemVisibility.Never;
                this.barAutoProfiling.Visibility = BarItemVisibility.Never;
                this.barDeviceHealth.Visibility = BarItemVisibility.Never;
                this.barPreferences.Visibility = BarItemVisibility.Never;
                this.barAbout.Visibility = BarItemVisibility.Never;
                this.barLicensing.Visibility = BarItemVisibility.Never;
                this.barScannerConfiguration.Visibility = BarItemVisibility.Never;
                this.barRegister.Visibility = BarItemVisibility.Never;

                // VRS_Exceptions shows most sections. Profiles depends on the ProfileManager
                // option, Exceptions on the VRSExceptions option, and Register only on the OEM
                // upgrade flag, not on the install-type and license-state rule used above. The
                // selection stays on the default, so the last used tab decides.
                if (m_StartupOptions.Source == StartupSource.VRS_Exceptions)
                {
                    this.barAutoProfiling.Visibility = BarItemVisibility.Always;
                    this.barDeviceHealth.Visibility = BarItemVisibility.Always;
                    this.barPreferences.Visibility = BarItemVisibility.Always;
                    this.barAbout.Visibility = BarItemVisibility.Always;
                    this.barLicensing.Visibility = BarItemVisibility.Always;
                    this.barScannerConfiguration.Visibility = BarItemVisibility.Always;
                    this.barProfiles.Visibility = m_StartupOptions.ProfileManager ? BarItemVisibility.Always : BarItemVisibility.Never;
                    this.barRegister.Visibility = userControlLicensing.OEMUpgrade ? BarItemVisibility.Never : BarItemVisibility.Always;

                    if (m_StartupOptions.VRSExceptions)
                    {
                        this.barExceptions.Visibility = BarItemVisibility.Always;
                    }
                }
                else if (m_StartupOptions.Source == StartupSource.App)
                {
                    if (m_StartupOptions.Activate)
                    {
                        this.barLicensing.Visibility = BarItemVisibility.Always;
                        SelectPanel = this.barLicensing;
                    }
                    else if (m_StartupOptions.Scanner)
                    {
                        this.barScannerConfiguration.Visibility = BarItemVisibility.Always;
                        SelectPanel = this.barScannerConfiguration;
                    }
                }
                else if ((m_StartupOptions.Source == StartupSource.ScannerSetup) || (m_StartupOptions.Source == StartupSource.App_Copy))
                {
                    if (m_StartupOptions.Scanner)
                    {
                        this.barScannerConfiguration.Visibility = BarItemVisibility.Always;
                        SelectPanel = this.barScannerConfiguration;
                    }
                }
                else if (m_StartupOptions.Source == StartupSource.VRS_Profiles)
                {
                    if (m_StartupOptions.ProfileManager)
                    {
                        this.barProfiles.Visibility = BarItemVisibility.Always;
                        SelectPanel = this.barProfiles;
                    }
                    else if (m_StartupOptions.VRSExceptions)
                    {
                        this.barExceptions.Visibility = BarItemVisibility.Always;
                        SelectPanel = this.barExceptions;
                    }
                }
                else if (m_StartupOptions.Source == StartupSource.Upgrade)
                {
                    this.barExceptions.Visibility = BarItemVisibility.Always;
                    SelectPanel = this.barExceptions;
                }
                else if (m_StartupOptions.Source == StartupSource.VRS_Menu)
                {
                    this.barRegister.Visibility = BarItemVisibility.Always;
                    SelectPanel = this.barRegister;
                }
            }

            // If it's the last used tab then select it on app load, but make sure it's enabled first. 
            if (SelectPanel == this.barPreferences)
            {
                AdminConsolePanel lastUsedTab = GetLastUsedTab();
                switch (lastUsedTab)
                {
                    case AdminConsolePanel.AutoProfiling:
                        SelectPanel = this.barAutoProfiling.Enabled ? this.barAutoProfiling : this.barAbout;
                        break;
                    case AdminConsolePanel.DeviceHealth:
                        SelectPanel = this.barDeviceHealth.Enabled ? this.barDeviceHealth : this.barAbout;
                        break;
                    case AdminConsolePanel.Licensing:
                        SelectPanel = this.barLicensing.Enabled ? this.barLicensing : this.barAbout;
                        break;
                    case AdminConsolePanel.Preferences:
                        SelectPanel = this.barPreferences.Enabled ? this.barPreferences : this.barAbout;
                        break;
                    case AdminConsolePanel.ProfileManager:
                        SelectPanel = this.barProfiles.Enabled && m_StartupOptions.ProfileManager ? this.barProfiles : this.barAbout;
                        break;
                    case AdminConsolePanel.ScannerConfiguration:
                        SelectPanel = this.barScannerConfiguration.Enabled ? this.barScannerConfiguration : this.barAbout;
                        break;
                    case AdminConsolePanel.VRS_Settings:
                        SelectPanel = this.barExceptions;
                        break;
                    case AdminConsolePanel.Registration:
                        SelectPanel = this.barRegister.Enabled ? this.barRegister : this.barAbout;
                        break;
                    default:
                        SelectPanel = this.barAbout;
                        break;
                }
            }

            return SelectPanel;
        }

        /// <summary>
        /// Each call builds a new single-line SuperToolTip and replaces whatever tooltip the item
        /// had.
        /// </summary>
        private void SetSuperTip(DevExpress.XtraBars.BarLargeButtonItem barButtonItem, String newToolTip)
        {
            SuperToolTip superToolTip1 = new SuperToolTip();
            ToolTipItem toolTipItem1 = new ToolTipItem();

            toolTipItem1.Text = newToolTip;
            superToolTip1.Items.Add(toolTipItem1);
            barButtonItem.SuperTip = superToolTip1;
        }

        /// <summary>
        /// Access is recomputed, then every panel is hidden and the Close and Refresh buttons are
        /// reset to their defaults, so each section only sets what differs. Delegates are attached
        /// only while the panel's delegate field is still null, so visiting a section again does
        /// not add duplicate handlers.
        /// </summary>
        private void LayoutForm()
        {
            // Reset all of the panels
            SetPanelAccess();

            this.userControlVrsExceptions.Visible = false;
            this.userControlProfileManager.Visible = false;
            this.userControlScannerConfiguration.Visible = false;
            this.userControlDeviceHealth.Visible = false;
            this.userControlLicensing.Visible = false;
            this.userControlVrsPreferences.Visible = false;
            this.userControlAutoProfiling.Visible = false;
            this.userControlRegistration.Visible = false;
            this.userControlAboutBox.Visible = false;

            this.buttonClose.Text = Galtarix.VRS.Administration.Console.Properties.Resources.ButtonClose_Text;
            Utilities.SetSuperTip(this.buttonClose, Galtarix.VRS.Administration.Console.Properties.Resources.ButtonClose_Tooltip);

            this.buttonRefresh.Visible = false;
            Utilities.SetSuperTip(this.buttonRefresh, String.Empty);

            switch (m_AdminSection)
            {
                case AdminConsolePanel.VRS_Settings:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_warning_32x32;
                    this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_VrsSettings;

                    // The exceptions panel receives the trap settings, the OEM flag and whether
                    // the scanner panel just set a new default scanner.
                    this.userControlVrsExceptions.TrapSettings = this.m_StartupOptions.TrapSettings;
                    this.userControlVrsExceptions.InitExceptionData = this.userControlScannerConfiguration.NewDefaultScanner;
                    this.userControlVrsExceptions.OEMInstallation = this.userControlLicensing.OEMOnlyInstall;

                    this.userControlVrsExceptions.Visible = true;
                    this.userControlVrsExceptions.Focus();

                    // The flag is cleared after it is handed over, so only the first Exceptions
                    // visit after a new default scanner sees it as true.
                    this.userControlScannerConfiguration.NewDefaultScanner = false;
                    break;
                case AdminConsolePanel.ProfileManager:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_organize_profiles_32x32;
                    this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_ProfileManager;

                    // The profile manager is re-initialized on every visit, with the
                    // m_DisablePublish value that SetPanelAccess just computed.
                    this.userControlProfileManager.Initialize(this.m_StartupOptions.CondorSettings, this.m_StartupOptions.SettingsUpdateMethod, 
                        this.m_InstallType, this.m_DisablePublish, this.userControlLicensing.OEMOnlyInstall);
                    
                    this.userControlProfileManager.Visible = true;
                    this.userControlProfileManager.Focus();
                    break;
                case AdminConsolePanel.ScannerConfiguration:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_scanner_32x32;

                    // When launched from the application, this section is a setup step, and Close
                    // is relabelled as Next.
                    if (this.m_StartupOptions.Source == StartupSource.App)
                    {
                        this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_ScannerConfiguration;
                        this.buttonClose.Text = Galtarix.VRS.Administration.Console.Properties.Resources.ButtonNext_Text;
                        Utilities.SetSuperTip(this.buttonClose, Galtarix.VRS.Administration.Console.Properties.Resources.ButtonNext_Tooltip);
                    }
                    else if (this.m_StartupOptions.Source == StartupSource.App_Copy)
                    {
                        this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_AddScanner;
                        this.Text = Galtarix.VRS.Administration.Console.Properties.Resources.CaptureUI_Title;
                        this.buttonClose.Text = Galtarix.VRS.Administration.Console.Properties.Resources.CaptureCancel;
                        Utilities.SetSuperTip(this.buttonClose, String.Empty);
                        this.buttonRefresh.Visible = true;
                        Utilities.SetSuperTip(this.buttonRefresh, Galtarix.VRS.Administration.Console.Properties.Resources.ButtonRefresh_ToolTip_ScannerConfig);

                        // This exchanges the Left positions that ResizeForm gave OK and Refresh,
                        // so OK takes the slot next to Close. For example, OK at 431 and Refresh
                        // at 514 become 514 and 431.
                        int temp = this.ButtonOK.Left;
                        this.ButtonOK.Left = this.buttonRefresh.Left;
                        this.buttonRefresh.Left = temp;

                        this.ButtonOK.Visible = true;
                    }
                    else
                    {
                        // A launch from the VRS exceptions screen uses the add-scanner header
                        // text. Any other source uses the general scanner configuration text.
                        this.labelSectionDescription.Text = (this.m_StartupOptions.Source == StartupSource.VRS_Exceptions) ?
                            Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_AddScanner :
                            Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_ScannerConfiguration;

                        this.buttonRefresh.Visible = true;
                        Utilities.SetSuperTip(this.buttonRefresh, Galtarix.VRS.Administration.Console.Properties.Resources.ButtonRefresh_ToolTip_ScannerConfig);
                    }

                    // The launch source, scanner option and OEM name are assigned before
                    // LoadScannerInformation is called.
                    this.userControlScannerConfiguration.StartupSource = m_StartupOptions.Source;
                    this.userControlScannerConfiguration.Scanner = m_StartupOptions.Scanner;
                    // An OEM name is passed only for OEM-only installs. Other installs get an
                    // empty string.
                    this.userControlScannerConfiguration.CurrentOEMName = (this.userControlLicensing.OEMOnlyInstall ? this.userControlLicensing.CurrentLicenseState.OEMName : String.Empty);
                    this.userControlScannerConfiguration.LoadScannerInformation();

                    // The scanner panel can close the whole dialog and open help through these two
                    // delegates.
                    if (this.userControlScannerConfiguration.closeDialog == null)
                    {
                        this.userControlScannerConfiguration.closeDialog += new ScannerConfiguration.CloseDialog(CloseMainDialog);
                    }
                    if (this.userControlScannerConfiguration.showHelp == null)
                    {
                        this.userControlScannerConfiguration.showHelp += new ScannerConfiguration.ShowHelp(ShowAdminConsoleHelp);
                    }

                    this.userControlScannerConfiguration.Visible = true;
                    this.userControlScannerConfiguration.Focus();
                    break;
                case AdminConsolePanel.DeviceHealth:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_condition_32x32;

                    // RefreshData is only called when Initialize succeeds. The header then reads
                    // the format with ": " plus that data, or with an empty string if
                    // initialization failed.
                    String tmpMessage = this.userControlDeviceHealth.Initialize() ? ": " + this.userControlDeviceHealth.RefreshData() : String.Empty;
                    this.labelSectionDescription.Text = String.Format(Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_DeviceHealth, tmpMessage);

                    this.buttonRefresh.Visible = true;
                    Utilities.SetSuperTip(this.buttonRefresh, Galtarix.VRS.Administration.Console.Properties.Resources.ButtonRefresh_ToolTip_DeviceHealth);

                    this.userControlDeviceHealth.Visible = true;
                    this.userControlDeviceHealth.Focus();
                    break;
                case AdminConsolePanel.Licensing:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_activate_32x32;

                    // When launched from the application, this is a setup step with a Next button
                    // and the installer description.
                    if (this.m_StartupOptions.Source == StartupSource.App)
                    {
                        this.buttonClose.Text = Galtarix.VRS.Administration.Console.Properties.Resources.ButtonNext_Text;
                        Utilities.SetSuperTip(this.buttonClose, Galtarix.VRS.Administration.Console.Properties.Resources.ButtonNext_Tooltip);

                        this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_LicenseInstaller;
                    }
                    else
                    {
                        this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_Activation;
                    }

                    // Lets the licensing panel call SetPanelAccess again, so the button states
                    // follow license changes.
                    if (this.userControlLicensing.setPanelAccess == null)
                    {
                        this.userControlLicensing.setPanelAccess += new Licensing.SetPanelAccess(SetPanelAccess);
                    }
                    // Replaces the SOLO installation type set in the designer with the detected
                    // one.
                    this.userControlLicensing.InstallType = m_InstallType;
                    this.userControlLicensing.Visible = true;
                    this.userControlLicensing.Focus();
                    break;
                case AdminConsolePanel.Preferences:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_vrs_preferences_32x32;
                    this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_ConsoleOptions;

                    // Preferences can trigger UpdateNow and SetPanelAccess through these two
                    // delegates.
                    if (this.userControlVrsPreferences.updateNow == null)
                    {
                        this.userControlVrsPreferences.updateNow += new Preferences.UpdateNow(UpdateNow);
                    }
                    if (this.userControlVrsPreferences.setPanelAccess == null)
                    {
                        this.userControlVrsPreferences.setPanelAccess += new Preferences.SetPanelAccess(SetPanelAccess);
                    }

                    // These values are copied into the preferences panel on each visit, so it sees
                    // the current license state and VRS status.
                    this.userControlVrsPreferences.InstallType = this.m_InstallType;
                    this.userControlVrsPreferences.KCInstalled = Utilities.IsKCInstalled;
                    this.userControlVrsPreferences.LicenseState = this.userControlLicensing.CurrentLicenseState.TheLicenseState;
                    this.userControlVrsPreferences.ProductLevel = this.userControlLicensing.CurrentLicenseState.ProductLevel;
                    this.userControlVrsPreferences.OEMInstallation = this.userControlLicensing.OEMOnlyInstall;
                    this.userControlVrsPreferences.VRSRunning = VRSIsRunning;

                    this.userControlVrsPreferences.Visible = true;
                    this.userControlVrsPreferences.Focus();
                    break;
                case AdminConsolePanel.AutoProfiling:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_train_32x32;
                    this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_AutoProfiling;

                    // Auto profiling is re-initialized with the launch's settings every time the
                    // section is shown.
                    this.userControlAutoProfiling.Initialize(this.m_StartupOptions.CondorSettings);

                    this.userControlAutoProfiling.Visible = true;
                    this.userControlAutoProfiling.Focus();
                    break;
                case AdminConsolePanel.About:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_vrs_BlueEmblem_32x32;
                    String aboutBoxTitle = String.Format(Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_About, (this.userControlLicensing.OEMOnlyInstall ? String.Empty : "Elite"));
                    this.labelSectionDescription.Text = aboutBoxTitle;
                    this.userControlAboutBox.oemResourceManager = m_OEMResourceManager;
                    // The about box gets license data built from the current license state,
                    // installation type and launch settings.
                    this.userControlAboutBox.LicenseData = this.userControlLicensing.CurrentLicenseState.GetAboutBoxData(m_InstallType, m_StartupOptions.CondorSettings);

                    this.userControlAboutBox.Visible = true;
                    this.userControlAboutBox.Focus();
                    break;
                case AdminConsolePanel.Registration:
                    this.picSectionIcon.Image = Galtarix.VRS.Administration.Console.ResourcesExt.IMG_activate_32x32;
                    this.labelSectionDescription.Text = Galtarix.VRS.Administration.Console.Properties.Resources.SectionDescription_Registration;

                    // The user, product and registration fields are copied from the licensing
                    // panel's current license state on each visit.
                    this.userControlRegistration.UserName = this.userControlLicensing.CurrentLicenseState.UserName;
                    this.userControlRegistration.Company = this.userControlLicensing.CurrentLicenseState.Company;
                    this.userControlRegistration.Email = this.userControlLicensing.CurrentLicenseState.Email;

                    this.userControlRegistration.OEMName = this.userControlLicensing.CurrentLicenseState.OEMName;
                    this.userControlRegistration.VrsVersion = this.userControlLicensing.CurrentLicenseState.VrsVersion;
                    this.userControlRegistration.Scanner = this.userControlLicensing.CurrentLicenseState.Scanner;
                    this.userControlRegistration.MachineID = this.userControlLicensing.CurrentLicenseState.MachineID;

                    this.userControlRegistration.RegistrationName = this.userControlLicensing.CurrentLicenseState.RegistrationName;
                    this.userControlRegistration.RegistrationCode = this.userControlLicensing.CurrentLicenseState.RegistrationCode;
                    this.userControlRegistration.GraceDaysLeft = this.userControlLicensing.CurrentLicenseState.RegistrationGraceDaysLeft;
                    this.userControlRegistration.Registered = this.userControlLicensing.CurrentLicenseState.Registered;
                    this.userControlRegistration.CorporateRegistration = this.userControlLicensing.CurrentLicenseState.CorporateRegistration;

                    this.userControlRegistration.LicenseManager = this.userControlLicensing.LicenseManager;
                    // Only a launch from the VRS menu marks the registration panel as called from
                    // VRS.
                    this.userControlRegistration.CalledFromVRS = (this.m_StartupOptions.Source == StartupSource.VRS_Menu);

                    // Registration can refresh license state and close the dialog through these
                    // delegates.
                    if (this.userControlRegistration.updateLicenseState == null)
                    {
                        this.userControlRegistration.updateLicenseState += new Registration.UpdateLicenseState(UpdateLicenseState);
                    }
                    if (this.userControlRegistration.closeDialog == null)
                    {
                        this.userControlRegistration.closeDialog += new Registration.CloseDialog(CloseMainDialog);
                    }

                    this.userControlRegistration.Visible = true;
                    this.userControlRegistration.Focus();
                    break;
            }
        }

        /// <summary>
        /// Lays out the form from the section bar's width. For example, with the bar 150 wide,
        /// panelSections.Left 10 and panelControl5 500 wide, panelControl5.Left becomes 10+154+8 =
        /// 172, its right edge is 672 and the form width is 688. With 75-wide buttons, Close sits
        /// at 597, Refresh at 514 and OK at 431.
        /// </summary>
        private void ResizeForm()
        {
            this.panelSections.Width = this.barDockSections.Width + 4;
            
            this.panelControl5.Left = this.panelSections.Left + this.panelSections.Width + 8;
            this.buttonClose.Left = this.panelControl5.Left + this.panelControl5.Width - this.buttonClose.Width;
            this.buttonRefresh.Left = this.buttonClose.Left - this.buttonRefresh.Width - 8;
            this.ButtonOK.Left = this.buttonRefresh.Left - this.ButtonOK.Width - 8;

            this.Width = this.panelControl5.Left + this.panelControl5.Width + 16;
        }

        // Read last used tab from settings file
        private AdminConsolePanel GetLastUsedTab()
        {
            // The saved name is compared exactly and case-sensitively against the enum names. A
            // null, empty or unknown value, or a case mismatch such as "devicehealth", leaves the
            // result as About.
            string lastUsedState;
            AdminConsolePanel tmpSection = AdminConsolePanel.About;

            using (AdminConfigUtility adminUtility = new AdminConfigUtility())
            {
                lastUsedState = adminUtility.Load().LastUsedState;

                foreach (String sectionName in Enum.GetNames(typeof(AdminConsolePanel)))
                {
                    if (sectionName.Equals(lastUsedState))
                    {
                        // SaveLastUsedTab stores the enum's ToString name, so a saved value
                        // round-trips to the same member here.
                        tmpSection = (AdminConsolePanel)Enum.Parse(typeof(AdminConsolePanel), sectionName);
                        break;
                    }
                }

                return tmpSection;
            }
        }

        // Store last used tab to settings file
        public void SaveLastUsedTab()
        {
            // Loads the whole config, changes one field and saves it again, so the other stored
            // fields are kept.
            using (AdminConfigUtility adminUtility = new AdminConfigUtility())
            {
                AdminConfig adminConfig = adminUtility.Load();
                adminConfig.LastUsedState = m_AdminSection.ToString();
                adminUtility.Save(adminConfig);
            }
        }

        private void LoadSettings()
        {
            // The window opens where the last run closed it. The width follows from the sections
            // (ResizeForm), so only the place and height are taken over.
            using (AdminConfigUtility adminUtility = new AdminConfigUtility())
            {
                // With no saved window settings, the designer's start position and bounds stay in
                // effect.
                FormSettings windowSettings = adminUtility.Load().MainWindowSettings;
                if (windowSettings != null)
                {
                    this.StartPosition = FormStartPosition.Manual;
                    // Saved Left, Top and Height are applied, and the current Width is kept.
                    this.SetBounds(windowSettings.Left, windowSettings.Top, this.Width, windowSettings.Height);
                }
            }

            // Each of these panels restores its own stored settings.
            this.userControlVrsExceptions.LoadSettings();
            this.userControlProfileManager.LoadSettings();
            this.userControlDeviceHealth.LoadSettings();
            this.userControlLicensing.LoadSettings();
            this.userControlVrsPreferences.LoadSettings();
            this.userControlAutoProfiling.LoadSettings();
        }

        /// <summary>
        /// Each panel saves first, then the window bounds, then the last used tab. Every step loads
        /// the config again before saving, so the later steps keep what the earlier ones wrote.
        /// </summary>
        private void SaveSettings()
        {
            this.userControlVrsExceptions.SaveSettings();
            this.userControlProfileManager.SaveSettings();
            this.userControlDeviceHealth.SaveSettings();
            this.userControlLicensing.SaveSettings();
            this.userControlVrsPreferences.SaveSettings();
            this.userControlAutoProfiling.SaveSettings();
            this.userControlScannerConfiguration.SaveSettings();

            using (AdminConfigUtility adminUtility = new AdminConfigUtility())
            {
                AdminConfig adminConfig = adminUtility.Load();
                // WindowState and Width are stored as well, but LoadSettings reads back only Left,
                // Top and Height.
                adminConfig.MainWindowSettings = new FormSettings { WindowState = this.WindowState.ToString(), Left = this.Left, Top = this.Top, Width = this.Width, Height = this.Height };
                adminUtility.Save(adminConfig);
            }

            SaveLastUsedTab();
        }

        /// <summary>
        /// Copies a file or folder to a new random name in the temp folder and returns that path. A
        /// file copy error is ignored. A path that is not a file is treated as a folder, and
        /// CopyFolder does nothing if it does not exist, so the returned path may not exist.
        /// </summary>
        private String BackupFileOrFolder(String path)
        {
            string backupPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

            if (File.Exists(path))
            {
                try
                {
                    File.Copy(path, backupPath, true);
                }
                catch
                {
                }
            }
            else
            {
                CopyFolder(path, backupPath);
            }

            return backupPath;
        }

        /// <summary>
        /// If the backup is a file, it overwrites path, and copy errors are ignored. Otherwise the
        /// backup folder is merged into path through CopyFolder.
        /// </summary>
        private void RestoreFileOrFolder(String path, String backupPath)
        {
            if (File.Exists(backupPath))
            {
                try
                {
                    File.Copy(backupPath, path, true);
                }
                catch
                {
                }
            }
            else
            {
                CopyFolder(backupPath, path);
            }
        }

        /// <summary>
        /// Recursively copies a folder tree and creates destination folders as needed. Files
        /// already present at the destination are left as they are. For example, an existing
        /// dest\a.txt keeps its content. Any exception ends the copy silently and leaves whatever
        /// was copied so far.
        /// </summary>
        private void CopyFolder(String sourceFolder, String destFolder)
        {
            try
            {
                // A missing source folder means nothing is copied and no destination folder is
                // created.
                if (!Directory.Exists(sourceFolder))
                    return;

                if (!Directory.Exists(destFolder))
                {
                    Directory.CreateDirectory(destFolder);
                }

                String[] tmpFilePaths = Directory.GetFiles(sourceFolder);
                foreach (string filePath in tmpFilePaths)
                {
                    String tmpFileName = Path.GetFileName(filePath);
                    String destFile = Path.Combine(destFolder, tmpFileName);
                    if (!File.Exists(destFile))
                    {
                        File.Copy(filePath, destFile);
                    }
                }

                String[] folders = Directory.GetDirectories(sourceFolder);

                foreach (string folder in folders)
                {
                    String innerFolderName = Path.GetFileName(folder);
                    String destInnerFolder = Path.Combine(destFolder, innerFolderName);
                    CopyFolder(folder, destInnerFolder);
                }
            }
            catch
            { }
        }
        #endregion

        #region Windows Form Designer generated code
 
        #region Dispose
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit dispose. The bar manager,
            // tooltip controller and look-and-feel go with the components container.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region InitializeComponent
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AdminDialog));
            DevExpress.Utils.SuperToolTip superToolTip1 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem1 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip2 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem2 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip3 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem3 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip4 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem4 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip5 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem5 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip6 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem6 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip7 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem7 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip8 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem8 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip9 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem9 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip10 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem10 = new DevExpress.Utils.ToolTipItem();
            DevExpress.Utils.SuperToolTip superToolTip11 = new DevExpress.Utils.SuperToolTip();
            DevExpress.Utils.ToolTipItem toolTipItem11 = new DevExpress.Utils.ToolTipItem();
            this.barManager = new DevExpress.XtraBars.BarManager(this.components);
            this.barSections = new DevExpress.XtraBars.Bar();
            this.barPreferences = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barExceptions = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barProfiles = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barAutoProfiling = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barLicensing = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barScannerConfiguration = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barRegister = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barDeviceHealth = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barAbout = new DevExpress.XtraBars.BarLargeButtonItem();
            this.barDockSections = new DevExpress.XtraBars.StandaloneBarDockControl();
            this.barDockControlTop = new DevExpress.XtraBars.BarDockControl();
            this.barDockControlBottom = new DevExpress.XtraBars.BarDockControl();
            this.barDockControlLeft = new DevExpress.XtraBars.BarDockControl();
            this.barDockControlRight = new DevExpress.XtraBars.BarDockControl();
            this.panelSections = new DevExpress.XtraEditors.PanelControl();
            this.buttonHelp = new DevExpress.XtraEditors.SimpleButton();
            this.toolTipAdminConsole = new DevExpress.Utils.ToolTipController(this.components);
            this.panelControl5 = new DevExpress.XtraEditors.PanelControl();
            this.panelControl4 = new DevExpress.XtraEditors.PanelControl();
            this.userControlAboutBox = new Galtarix.VRS.Administration.Console.AboutBox.UserControlAboutBox();
            this.userControlRegistration = new Galtarix.VRS.Administration.Console.Registration.UserControlRegistration();
            this.userControlAutoProfiling = new Galtarix.VRS.Administration.Console.AutoProfile.UserControlAutoProfiling();
            this.userControlProfileManager = new Galtarix.VRS.Administration.Console.ProfileManager.UserControlProfileManager();
            this.userControlVrsPreferences = new Galtarix.VRS.Administration.Console.Preferences.UserControlVrsPreferences();
            this.userControlLicensing = new Galtarix.VRS.Administration.Console.Licensing.UserControlLicensing();
            this.userControlDeviceHealth = new Galtarix.VRS.Administration.Console.DeviceHealth.UserControlDeviceHealth();
            this.userControlScannerConfiguration = new Galtarix.VRS.Administration.Console.ScannerConfiguration.UserControlScannerConfiguration();
            this.userControlVrsExceptions = new Galtarix.VRS.Administration.Console.Exceptions.UserControlVrsExceptions();
            this.panelControl3 = new DevExpress.XtraEditors.PanelControl();
            this.panelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.labelSectionDescription = new DevExpress.XtraEditors.LabelControl();
            this.picSectionIcon = new System.Windows.Forms.PictureBox();
            this.defaultLookAndFeel = new DevExpress.LookAndFeel.DefaultLookAndFeel(this.components);
            this.buttonClose = new DevExpress.XtraEditors.SimpleButton();
            this.buttonRefresh = new DevExpress.XtraEditors.SimpleButton();
            this.ButtonOK = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.barManager)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelSections)).BeginInit();
            this.panelSections.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl5)).BeginInit();
            this.panelControl5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl4)).BeginInit();
            this.panelControl4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl1)).BeginInit();
            this.panelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picSectionIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // barManager
            // 
            this.barManager.AllowCustomization = false;
            this.barManager.AllowMoveBarOnToolbar = false;
            this.barManager.AllowQuickCustomization = false;
            this.barManager.Bars.AddRange(new DevExpress.XtraBars.Bar[] {
            this.barSections});
            this.barManager.DockControls.Add(this.barDockControlTop);
            this.barManager.DockControls.Add(this.barDockControlBottom);
            this.barManager.DockControls.Add(this.barDockControlLeft);
            this.barManager.DockControls.Add(this.barDockControlRight);
            this.barManager.DockControls.Add(this.barDockSections);
            this.barManager.Form = this;
            this.barManager.Items.AddRange(new DevExpress.XtraBars.BarItem[] {
            this.barScannerConfiguration,
            this.barDeviceHealth,
            this.barLicensing,
            this.barPreferences,
            this.barExceptions,
            this.barProfiles,
            this.barAutoProfiling,
            this.barRegister,
            this.barAbout});
            this.barManager.MainMenu = this.barSections;
            this.barManager.MaxItemId = 23;
            //			 
            //			 barSections	
            //			 
            this.barSections.Appearance.ForeColor = System.Drawing.Color.Black;
            this.barSections.Appearance.Options.UseFont = true;
            this.barSections.Appearance.Options.UseForeColor = true;
            this.barSections.BarItemVertIndent = 8;
            this.barSections.BarName = "Sections";
            this.barSections.DockCol = 0;
            this.barSections.DockRow = 0;
            this.barSections.DockStyle = DevExpress.XtraBars.BarDockStyle.Standalone;
            this.barSections.LinksPersistInfo.AddRange(new DevExpress.XtraBars.LinkPersistInfo[] {
            new DevExpress.XtraBars.LinkPersistInfo(this.barPreferences),
            new DevExpress.XtraBars.LinkPersistInfo(this.barExceptions),
            new DevExpress.XtraBars.LinkPersistInfo(this.barProfiles),
            new DevExpress.XtraBars.LinkPersistInfo(this.barAutoProfiling),
            new DevExpress.XtraBars.LinkPersistInfo(this.barLicensing),
            new DevExpress.XtraBars.LinkPersistInfo(this.barScannerConfiguration),
            new DevExpress.XtraBars.LinkPersistInfo(this.barRegister),
            new DevExpress.XtraBars.LinkPersistInfo(this.barDeviceHealth),
            new DevExpress.XtraBars.LinkPersistInfo(this.barAbout)});
            this.barSections.OptionsBar.AllowQuickCustomization = false;
            this.barSections.OptionsBar.DisableClose = true;
            this.barSections.OptionsBar.DisableCustomization = true;
            this.barSections.OptionsBar.DrawDragBorder = false;
            this.barSections.OptionsBar.MultiLine = true;
            this.barSections.OptionsBar.RotateWhenVertical = false;
            this.barSections.OptionsBar.UseWholeRow = true;
            this.barSections.StandaloneBarDockControl = this.barDockSections;
            resources.ApplyResources(this.barSections, "barSections");
            //			 
            //			 barPreferences	
            //			 
            this.barPreferences.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barPreferences, "barPreferences");
            this.barPreferences.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barPreferences.GroupIndex = 1;
            this.barPreferences.Id = 15;
            this.barPreferences.MinSize = new System.Drawing.Size(140, 0);
            this.barPreferences.Name = "barPreferences";
            resources.ApplyResources(toolTipItem1, "toolTipItem1");
            superToolTip1.Items.Add(toolTipItem1);
            this.barPreferences.SuperTip = superToolTip1;
            this.barPreferences.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barPreferences_ItemClick);
            //			 
            //			 barExceptions	
            //			 
            this.barExceptions.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barExceptions, "barExceptions");
            this.barExceptions.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barExceptions.GroupIndex = 1;
            this.barExceptions.Id = 7;
            this.barExceptions.MinSize = new System.Drawing.Size(140, 0);
            this.barExceptions.Name = "barExceptions";
            resources.ApplyResources(toolTipItem2, "toolTipItem2");
            superToolTip2.Items.Add(toolTipItem2);
            this.barExceptions.SuperTip = superToolTip2;
            this.barExceptions.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barExceptions_ItemClick);
            //			 
            //			 barProfiles	
            //			 
            this.barProfiles.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barProfiles, "barProfiles");
            this.barProfiles.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barProfiles.GroupIndex = 1;
            this.barProfiles.Id = 17;
            this.barProfiles.MinSize = new System.Drawing.Size(140, 0);
            this.barProfiles.Name = "barProfiles";
            resources.ApplyResources(toolTipItem3, "toolTipItem3");
            superToolTip3.Items.Add(toolTipItem3);
            this.barProfiles.SuperTip = superToolTip3;
            this.barProfiles.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barProfiles_ItemClick);
            //			 
            //			 barAutoProfiling	
            //			 
            this.barAutoProfiling.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barAutoProfiling, "barAutoProfiling");
            this.barAutoProfiling.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barAutoProfiling.GroupIndex = 1;
            this.barAutoProfiling.Id = 19;
            this.barAutoProfiling.MinSize = new System.Drawing.Size(140, 0);
            this.barAutoProfiling.Name = "barAutoProfiling";
            resources.ApplyResources(toolTipItem4, "toolTipItem4");
            superToolTip4.Items.Add(toolTipItem4);
            this.barAutoProfiling.SuperTip = superToolTip4;
            this.barAutoProfiling.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barAutoProfiling_ItemClick);
            //			 
            //			 barLicensing	
            //			 
            this.barLicensing.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barLicensing, "barLicensing");
            this.barLicensing.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barLicensing.GroupIndex = 1;
            this.barLicensing.Id = 13;
            this.barLicensing.MinSize = new System.Drawing.Size(140, 0);
            this.barLicensing.Name = "barLicensing";
            resources.ApplyResources(toolTipItem5, "toolTipItem5");
            superToolTip5.Items.Add(toolTipItem5);
            this.barLicensing.SuperTip = superToolTip5;
            this.barLicensing.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barLicensing_ItemClick);
            //			 
            //			 barScannerConfiguration	
            //			 
            this.barScannerConfiguration.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barScannerConfiguration, "barScannerConfiguration");
            this.barScannerConfiguration.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barScannerConfiguration.GroupIndex = 1;
            this.barScannerConfiguration.Id = 11;
            this.barScannerConfiguration.MinSize = new System.Drawing.Size(140, 0);
            this.barScannerConfiguration.Name = "barScannerConfiguration";
            resources.ApplyResources(toolTipItem6, "toolTipItem6");
            superToolTip6.Items.Add(toolTipItem6);
            this.barScannerConfiguration.SuperTip = superToolTip6;
            this.barScannerConfiguration.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barScannerConfiguration_ItemClick);
            //			 
            //			 barRegister	
            //			 
            this.barRegister.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barRegister, "barRegister");
            this.barRegister.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barRegister.GroupIndex = 1;
            this.barRegister.Id = 21;
            this.barRegister.MinSize = new System.Drawing.Size(140, 0);
            this.barRegister.Name = "barRegister";
            resources.ApplyResources(toolTipItem7, "toolTipItem7");
            superToolTip7.Items.Add(toolTipItem7);
            this.barRegister.SuperTip = superToolTip7;
            this.barRegister.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barRegister_ItemClick);
            //			 
            //			 barDeviceHealth	
            //			 
            this.barDeviceHealth.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barDeviceHealth, "barDeviceHealth");
            this.barDeviceHealth.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barDeviceHealth.GroupIndex = 1;
            this.barDeviceHealth.Id = 12;
            this.barDeviceHealth.MinSize = new System.Drawing.Size(140, 0);
            this.barDeviceHealth.Name = "barDeviceHealth";
            resources.ApplyResources(toolTipItem8, "toolTipItem8");
            superToolTip8.Items.Add(toolTipItem8);
            this.barDeviceHealth.SuperTip = superToolTip8;
            this.barDeviceHealth.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barDeviceHealth_ItemClick);
            //			 
            //			 barAbout	
            //			 
            this.barAbout.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check;
            resources.ApplyResources(this.barAbout, "barAbout");
            this.barAbout.CaptionAlignment = DevExpress.XtraBars.BarItemCaptionAlignment.Left;
            this.barAbout.GroupIndex = 1;
            this.barAbout.Id = 22;
            this.barAbout.MinSize = new System.Drawing.Size(140, 0);
            this.barAbout.Name = "barAbout";
            resources.ApplyResources(toolTipItem9, "toolTipItem9");
            superToolTip9.Items.Add(toolTipItem9);
            this.barAbout.SuperTip = superToolTip9;
            this.barAbout.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barAbout_ItemClick);
            //			 
            //			 barDockSections	
            //			 
            this.barDockSections.Appearance.Options.UseBackColor = true;
            resources.ApplyResources(this.barDockSections, "barDockSections");
            this.barDockSections.AutoSizeInLayoutControl = false;
            this.barDockSections.IsVertical = true;
            this.barDockSections.Name = "barDockSections";
            this.barDockSections.Resize += new System.EventHandler(this.barDockSections_Resize);
            //			 
            //			 panelSections	
            //			 
            this.panelSections.Controls.Add(this.barDockSections);
            resources.ApplyResources(this.panelSections, "panelSections");
            this.panelSections.Name = "panelSections";
            //			 
            //			 buttonHelp	
            //			 
            resources.ApplyResources(this.buttonHelp, "buttonHelp");
            this.buttonHelp.Name = "buttonHelp";
            resources.ApplyResources(toolTipItem11, "toolTipItem11");
            superToolTip11.Items.Add(toolTipItem11);
            this.buttonHelp.SuperTip = superToolTip11;
            this.buttonHelp.ToolTipController = this.toolTipAdminConsole;
            this.buttonHelp.Click += new System.EventHandler(this.buttonHelp_Click);
            //			 
            //			 toolTipAdminConsole	
            //			 
            this.toolTipAdminConsole.Rounded = true;
            this.toolTipAdminConsole.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            //			 
            //			 panelControl5	
            //			 
            this.panelControl5.Controls.Add(this.panelControl4);
            this.panelControl5.Controls.Add(this.panelControl3);
            this.panelControl5.Controls.Add(this.panelControl1);
            resources.ApplyResources(this.panelControl5, "panelControl5");
            this.panelControl5.Name = "panelControl5";
            //			 
            //			 panelControl4	
            //			 
            this.panelControl4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.panelControl4.Controls.Add(this.userControlAboutBox);
            this.panelControl4.Controls.Add(this.userControlRegistration);
            this.panelControl4.Controls.Add(this.userControlAutoProfiling);
            this.panelControl4.Controls.Add(this.userControlProfileManager);
            this.panelControl4.Controls.Add(this.userControlVrsPreferences);
            this.panelControl4.Controls.Add(this.userControlLicensing);
            this.panelControl4.Controls.Add(this.userControlDeviceHealth);
            this.panelControl4.Controls.Add(this.userControlScannerConfiguration);
            this.panelControl4.Controls.Add(this.userControlVrsExceptions);
            resources.ApplyResources(this.panelControl4, "panelControl4");
            this.panelControl4.Name = "panelControl4";
            //			 
            //			 userControlAboutBox	
            //			 
            resources.ApplyResources(this.userControlAboutBox, "userControlAboutBox");
            this.userControlAboutBox.Name = "userControlAboutBox";
            //			 
            //			 userControlRegistration	
            //			 
            resources.ApplyResources(this.userControlRegistration, "userControlRegistration");
            this.userControlRegistration.Name = "userControlRegistration";
            //			 
            //			 userControlAutoProfiling	
            //			 
            resources.ApplyResources(this.userControlAutoProfiling, "userControlAutoProfiling");
            this.userControlAutoProfiling.Name = "userControlAutoProfiling";
            //			 
            //			 userControlProfileManager	
            //			 
            resources.ApplyResources(this.userControlProfileManager, "userControlProfileManager");
            this.userControlProfileManager.Name = "userControlProfileManager";
            //			 
            //			 userControlVrsPreferences	
            //			 
            resources.ApplyResources(this.userControlVrsPreferences, "userControlVrsPreferences");
            this.userControlVrsPreferences.Name = "userControlVrsPreferences";
            //			 
            //			 userControlLicensing	
            //			 
            resources.ApplyResources(this.userControlLicensing, "userControlLicensing");
            this.userControlLicensing.InstallType = Galtarix.VRS.Administration.Console.Tools.InstallationType.SOLO;
            this.userControlLicensing.Name = "userControlLicensing";
            //			 
            //			 userControlDeviceHealth	
            //			 
            resources.ApplyResources(this.userControlDeviceHealth, "userControlDeviceHealth");
            this.userControlDeviceHealth.Name = "userControlDeviceHealth";
            //			 
            //			 userControlScannerConfiguration	
            //			 
            resources.ApplyResources(this.userControlScannerConfiguration, "userControlScannerConfiguration");
            this.userControlScannerConfiguration.Name = "userControlScannerConfiguration";
            this.userControlScannerConfiguration.NewDefaultScanner = false;
            this.userControlScannerConfiguration.RunFromCapture = false;
            this.userControlScannerConfiguration.StartupSource = Galtarix.VRS.Administration.Console.Tools.StartupSource.Deactivate;
            //			 
            //			 userControlVrsExceptions	
            //			 
            resources.ApplyResources(this.userControlVrsExceptions, "userControlVrsExceptions");
            this.userControlVrsExceptions.Name = "userControlVrsExceptions";
            this.userControlVrsExceptions.OEMInstallation = false;
            //			 
            //			 panelControl3	
            //			 
            this.panelControl3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            resources.ApplyResources(this.panelControl3, "panelControl3");
            this.panelControl3.Name = "panelControl3";
            //			 
            //			 panelControl1	
            //			 
            this.panelControl1.Controls.Add(this.labelSectionDescription);
            this.panelControl1.Controls.Add(this.picSectionIcon);
            resources.ApplyResources(this.panelControl1, "panelControl1");
            this.panelControl1.Name = "panelControl1";
            //			 
            //			 labelSectionDescription	
            //			 
            this.labelSectionDescription.Appearance.Font = new System.Drawing.Font("Tahoma", 10F);
            this.labelSectionDescription.Appearance.Options.UseFont = true;
            this.labelSectionDescription.Appearance.Options.UseTextOptions = true;
            this.labelSectionDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            resources.ApplyResources(this.labelSectionDescription, "labelSectionDescription");
            this.labelSectionDescription.Name = "labelSectionDescription";
            //			 
            //			 picSectionIcon	
            //			 
            resources.ApplyResources(this.picSectionIcon, "picSectionIcon");
            this.picSectionIcon.Name = "picSectionIcon";
            this.picSectionIcon.TabStop = false;
            //			 
            //			 buttonClose	
            //			 
            resources.ApplyResources(this.buttonClose, "buttonClose");
            this.buttonClose.Name = "buttonClose";
            resources.ApplyResources(toolTipItem10, "toolTipItem10");
            superToolTip10.Items.Add(toolTipItem10);
            this.buttonClose.SuperTip = superToolTip10;
            this.buttonClose.ToolTipController = this.toolTipAdminConsole;
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            //			 
            //			 buttonRefresh	
            //			 
            resources.ApplyResources(this.buttonRefresh, "buttonRefresh");
            this.buttonRefresh.Name = "buttonRefresh";
            this.buttonRefresh.ToolTipController = this.toolTipAdminConsole;
            this.buttonRefresh.Click += new System.EventHandler(this.buttonRefresh_Click);
            //			 
            //			 ButtonOK	
            //			 
            resources.ApplyResources(this.ButtonOK, "ButtonOK");
            this.ButtonOK.Name = "ButtonOK";
            this.ButtonOK.Click += new System.EventHandler(this.buttonOK_Click);
            //			 
            //			 AdminDialog	
            //			 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ButtonOK);
            this.Controls.Add(this.buttonRefresh);
            this.Controls.Add(this.panelControl5);
            this.Controls.Add(this.buttonClose);
            this.Controls.Add(this.buttonHelp);
            this.Controls.Add(this.panelSections);
            this.Controls.Add(this.barDockControlLeft);
            this.Controls.Add(this.barDockControlRight);
            this.Controls.Add(this.barDockControlBottom);
            this.Controls.Add(this.barDockControlTop);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AdminDialog";
            this.Load += new System.EventHandler(this.AdminDialog_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AdminDialog_FormClosing);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.AdminDialog_HelpRequested);
            ((System.ComponentModel.ISupportInitialize)(this.barManager)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelSections)).EndInit();
            this.panelSections.ResumeLayout(false);
            this.panelSections.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl5)).EndInit();
            this.panelControl5.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.panelControl4)).EndInit();
            this.panelControl4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.panelControl3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl1)).EndInit();
            this.panelControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picSectionIcon)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        #endregion
    }
}
