/*
 * Declares three enums: outcomes of license-data validation, help topic identifiers, and license
 * levels as bit flags. Each HelpID alias is assigned an existing member, so both names of a topic
 * compare equal and convert to the same integer. VrsLicenseLevel members can be combined with
 * bitwise OR.
 */
using System;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public enum LicenseValidationError
    {
        /// <summary>
        /// First member, so it takes the value 0, which is also the default of an unassigned
        /// LicenseValidationError.
        /// </summary>
        NoError,
        CompanyNameEmpty,
        EmailEmpty,
        LicenseCodeDeactivated,
        LicenseCodeEmpty,
        LicenseCodeInvalid,
        LicenseLevelInvalid,
        LicenseNotInGracePeriod,
        LicenseStorageInvalid,
        LicenseStorageMissing,
        LicenseStorageRemoved,
        LicenseVersionInvalid,
        MachineIdEmpty,
        MachineIdInvalid,
        PartNumberEmpty,
        PartNumberInvalidLength,
        PartNumberInvalidProduct,
        PartNumberInvalidVersion,
        ProductCodeEmpty,
        ProductCodeInvalid,
        SerialNumberEmpty,
        SerialNumberInvalid,
        UserNameEmpty
    }

    public enum HelpID
    {
        PreferencesTab,
        ExceptionsTab,
        ProfilesTab,
        AutoProfileTab,
        LicenseTab,
        ScannerConfigTab,
        RegisterTab,
        DeviceHealthTab,
        AboutTab,
        ConfigureSources,
        SourceProperties,
        HelpTabIndex,
        HelpTabSearch,
        RunFromCapture,

        // The names the console core uses for the same topics.
        Preferences = PreferencesTab,
        VrsExceptions = ExceptionsTab,
        ProfileManager = ProfilesTab,
        AutoProfiling = AutoProfileTab,
        Licensing = LicenseTab,
        ScannerConfiguration = ScannerConfigTab,
        Registration = RegisterTab,
        DeviceHealth = DeviceHealthTab,
        About = AboutTab,
        ConfigurePaperSources = ConfigureSources,
        PaperSourceProperties = SourceProperties,
        HelpTopics = HelpTabIndex
    }

    /// <summary>
    /// Each named level uses its own bit, so a combined value such as 0x0A holds both VRSBasic and
    /// VRSWorkgroup, and Unknown at 0 means no bit is set.
    /// </summary>
    [FlagsAttribute]
    public enum VrsLicenseLevel
    {
        Unknown = 0,
        VRSDemo = 0x00000001,
        VRSBasic = 0x00000002,
        VRSDesktop = 0x00000004,
        VRSWorkgroup = 0x00000008,
        VRSProduction = 0x00000010,
        VRSImport = 0x00000020
    }
}
