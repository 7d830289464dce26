/*
 * Gathers the figures for a migration summary report: migrated profile names with their storage
 * file paths, item counts per section, and error messages. AddMigratedProfile both adds one to the
 * Profiles count and records the profile. The string constants are the keys used for counts. The
 * two enums list the report's sections, each with a Description string, and the kinds of report
 * entries.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Resources;
using System.Collections.Generic;
using System.Collections.Specialized;
using Microsoft.Win32;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.CustomMigrator;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// To manage summary report 
    /// </summary>
    public class SummaryReportLog
    {
        /// <summary>
        /// Constructor to init a Report
        /// </summary>
        public SummaryReportLog()
        {
            // StringDictionary stores keys in lowercase, so "Std" and "STD" count as the same
            // profile.
            MigratedProfiles = new StringDictionary();
            // The default comparer is case-sensitive, so "CUI" and "cui" would be counted
            // separately.
            MigrationItems = new Dictionary<string, int>();
            ErrorLog = new StringCollection();
        }

        /// <summary>
        /// Key-value pair of profiles
        /// key:     user profile name
        /// value:   default file location of the ProfileStorage file
        /// </summary>
        StringDictionary MigratedProfiles { get; set; }

        /// <summary>
        /// Key-value pair of migration items
        /// key:     migration item type
        /// value:   number of the migration item
        /// </summary>
        private Dictionary<string, int> MigrationItems { get; set; }

        /// <summary>
        /// String array of errors
        /// </summary>
        private StringCollection ErrorLog { get; set; }

        /// <summary>
        /// Add a migrated profile
        /// </summary>
        /// <param name="profileName">user profile name</param>
        /// <param name="defaultMigrationFile">default file location of the ProfileStorage file</param>
        public void AddMigratedProfile(string profileName, string defaultMigrationFile)
        {
            // The count rises on every call, even for a name already recorded; two calls with
            // "Std" give a Profiles count of 2 but only one dictionary entry.
            AddMigratedItemsCount(SummaryReportLog.Profiles, 1);
            // The first path recorded for a name is kept, and later paths for that name are
            // dropped.
            if (MigratedProfiles.ContainsKey(profileName) == false)
            {
                MigratedProfiles.Add(profileName, defaultMigrationFile);
            }
        }

        /// <summary>
        /// Any string can serve as the key; for example, adding 3 and then 2 under "CUI" leaves 5,
        /// and a negative count lowers the total.
        /// </summary>
        public void AddMigratedItemsCount(string logSection, int count)
        {
            // Accumulate the migrated items count for the given section
            if (MigrationItems.ContainsKey(logSection) == true)
            {
                MigrationItems[logSection] += count;
            }
            else
            {
                MigrationItems.Add(logSection, count);
            }
        }

        /// <summary>
        /// Duplicate messages are kept, and each one adds to the count that HasErrors checks.
        /// </summary>
        public void AddErrorLog(string errorLog)
        {
            ErrorLog.Add(errorLog);
        }

        /// <summary>
        /// Check if there is any error or not.
        /// </summary>
        public bool HasErrors()
        {
            return ErrorLog.Count > 0;
        }

        /// <summary>
        /// Keys for the per-section counts; some values differ from their names, for example
        /// PlotFiles maps to "Print Stamp Parameters File".
        /// </summary>
        public const string CustomIcon = "Custom Icon Image Folder";
        public const string ContentCatalog = "Content Catalog";
        public const string PGP = "PGP";
        public const string LineType = "LineType";
        public const string AcadLineType = "AcadLineType";
        public const string IsoLineType = "IsoLineType";
        public const string UserLineType = "UserLineType";
        public const string HatchPattern = "HatchPattern";
        public const string AcadHatchPattern = "AcadHatchPattern";
        public const string IsoHatchPattern = "IsoHatchPattern";
        public const string UserHatchPattern = "UserHatchPattern";
        public const string PlotFiles = "Print Stamp Parameters File";
        public const string PlotterConfig = "Plotter Configuration";
        public const string PlotterStyle = "Plotter Style";
        public const string PMP = "Plot Model Parameters";
        public const string Shapes = "Shapes";
        public const string ToolPalettes = "ToolPalettes";
        /// <summary>
        /// AddMigratedProfile uses this key for its count.
        /// </summary>
        public const string Profiles = "Profiles";
        public const string CUI = "CUI";
        public const string ProfileStorage = "ProfileStorage";
        public const string DrawingTemplates = "Drawing Templates";
        public const string Materials = "Materials";
    }


    /// <summary>
    /// Report sections as an enum, separate from the string keys above; each member's Description
    /// text can be read back through TypeDescriptor or reflection.
    /// </summary>
    public enum SummaryReportLogSection
    {
        [Description("DESC_SUMMARY_REPORT_General")]
        General,
        [Description("DESC_SUMMARY_REPORT_Error")]
        Error,
        [Description("DESC_SUMMARY_REPORT_Profiles")]
        Profiles,
        [Description("DESC_SUMMARY_REPORT_CUI")]
        CUI,
        [Description("DESC_SUMMARY_REPORT_ToolPalettes")]
        ToolPalettes,
        [Description("DESC_SUMMARY_REPORT_CustomIcon")]
        CustomIcon,
        [Description("DESC_SUMMARY_REPORT_ContentCatalog")]
        ContentCatalog,
        [Description("DESC_SUMMARY_REPORT_ProfileStorage")]
        ProfileStorage,
        [Description("DESC_SUMMARY_REPORT_PGP")]
        PGP,
        [Description("DESC_SUMMARY_REPORT_LineType")]
        LineType,
        [Description("DESC_SUMMARY_REPORT_ACADLineType")]
        ACADLineType,
        [Description("DESC_SUMMARY_REPORT_ISOLineType")]
        ISOLineType,
        [Description("DESC_SUMMARY_REPORT_UserLineType")]
        UserLineType,
        [Description("DESC_SUMMARY_REPORT_HatchPattern")]
        HatchPattern,
        [Description("DESC_SUMMARY_REPORT_ACADHatchPattern")]
        ACADHatchPattern,
        [Description("DESC_SUMMARY_REPORT_ISOHatchPattern")]
        ISOHatchPattern,
        [Description("DESC_SUMMARY_REPORT_UserHatchPattern")]
        UserHatchPattern,
        [Description("DESC_SUMMARY_REPORT_PlotFiles")]
        PlotFiles,
        [Description("DESC_SUMMARY_REPORT_PlotterConfig")]
        PlotterConfig,
        [Description("DESC_SUMMARY_REPORT_PlotterStyle")]
        PlotterStyle,
        [Description("DESC_SUMMARY_REPORT_PlotterPMP")]
        PMP,
        [Description("DESC_SUMMARY_REPORT_DrawingTemplates")]
        DrawingTemplates,
        [Description("DESC_SUMMARY_REPORT_Shapes")]
        Shapes,
        [Description("DESC_SUMMARY_REPORT_Materials")]
        Materials
    };

    /// <summary>
    /// Kinds of entries a summary report can hold, from product names and migration time to paths
    /// and CUI files.
    /// </summary>
    public enum SummaryReportLogCategory
    {
        Description,
        Error,
        SourceProduct,
        DestinationProduct,
        MigrationTime,
        RestoreText,
        DefaultProfileName,
        MigrationItemCount,
        FromPath,
        ToPath,
        DetailInfo,
        MainCUI,
        EnterpriseCUI,
    }
}
