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
        AboutPanel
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
        Standalone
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
    }
}
