using System;

namespace Galtarix.VRS.Administration.Console.Tools
{
    /// <summary>
    /// The numeric order is significant because VrsExceptionsPanel is pinned to 0; values may be
    /// stored or used as indexes.
    /// </summary>
    public enum AdminConsolePanel
    {
        VrsExceptionsPanel = 0,
        ProfilesPanel,
        ScannerConfigurationPanel,
        DeviceHealthPanel,
        LicensingPanel,
        PreferencesPanel,
        AutoProfilePanel,
        RegisterPanel,
        AboutPanel,

        // The names the console core uses for the same panels.
        VRS_Settings = VrsExceptionsPanel,
        ProfileManager = ProfilesPanel,
        ScannerConfiguration = ScannerConfigurationPanel,
        DeviceHealth = DeviceHealthPanel,
        Licensing = LicensingPanel,
        Preferences = PreferencesPanel,
        AutoProfiling = AutoProfilePanel,
        Registration = RegisterPanel,
        About = AboutPanel
    }

    /// <summary>
    /// Member order must match VrsLanguageCultureIdentifier name for name, where System is 0 in
    /// both enums.
    /// </summary>
    public enum VrsLanguage
    {
        System = 0,
        Chinese_Simplified,
        Chinese_Traditional,
        Czech,
        English,
        French,
        German,
        Italian,
        Japanese,
        Korean,
        Portuguese_Brazilian,
        Russian,
        Spanish
    }

    /// <summary>
    /// The values are Windows LCIDs that CultureInfo.GetCultureInfo accepts; 0 keeps the system
    /// culture.
    /// </summary>
    public enum VrsLanguageCultureIdentifier
    {
        System = 0,
        Chinese_Simplified = 2052,
        Chinese_Traditional = 1028,
        Czech = 1029,
        English = 1033,
        French = 1036,
        German = 1031,
        Italian = 1040,
        Japanese = 1041,
        Korean = 1042,
        Portuguese_Brazilian = 1046,
        Russian = 1049,
        Spanish = 3082
    }

    /// <summary>
    /// Parsed from config by comparing with ToString(), so renaming a member breaks that match.
    /// </summary>
    public enum InstallationType
    {
        Server,
        Workstation,
        Standalone,

        // The name the console core uses.
        SOLO = Standalone
    }

    public enum StartupSource
    {
        Installer,
        StartMenu,
        TestConsole,
        InteractiveViewer,
        Capture,
        KCScanAdmin,
        Desktop,
        VRSInfo,
        VRS,

        // The sources the console core uses. The start options set a launch under one name and
        // the main window reads it under another, so both names of a launch share one value.
        DesktopIcon = Desktop,
        VRSAdminUtility = Desktop,
        Deactivate = Desktop,
        CommandLine = Installer,
        App = Installer,
        KC10 = Capture,
        App_Copy = Capture,
        KC10FromAnnotationManager = KCScanAdmin,
        ScannerSetup = KCScanAdmin,
        RegisterFromCommandLine = VRS,
        VRS_Menu = VRS,
        Internal,
        VRS_Profiles = Internal,
        ConsolidatedSettings,
        VRS_Exceptions = ConsolidatedSettings,
        Upgrade
    }
}
