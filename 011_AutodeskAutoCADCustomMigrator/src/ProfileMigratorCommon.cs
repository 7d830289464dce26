using System;
using System.IO;
using System.Security;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

using Microsoft.Win32;
namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// Plain text logging, one line per call.
    /// </summary>
    public interface ITxtLog
    {
        void Log2File(string sLine);
    }

    /// <summary>
    ///  Interface Definition of IXMLLog
    /// </summary>
    public interface IXmlLog
    {
        /// <summary>
        /// Start Logging a new section
        /// </summary>
        /// <param name="section">Section name</param>
        void LogXMLStartSection(LogSection section);

        /// <summary>
        /// End the current log section.
        /// </summary>
        void LogXMLEndSection();

        /// <summary>
        /// Log a XML element for the given operation.
        /// </summary>
        /// <param name="operation">Registry/File etc</param>
        /// <param name="category">Error/Usage etc</param>
        /// <param name="message">The message</param>
        void LogXMLElement(LogOperation operation, LogCategory category, string message);
    }

    /// <summary>
    /// The migration log: plain lines and XML elements.
    /// </summary>
    public interface IFileLog : ITxtLog, IXmlLog
    {
    }

    public enum LogCategory
    {
        Usage,
        Error,
        HiddenError,
        GeneralInfo,
        SummaryInfo,
        FileCopy,
        DataMigrated,
        ProfileMigrated,
        DetailInfo
    };

    public enum LogOperation
    {
        Flag, // Value by itself
        Registry,
        File,
        Message
    };

    public enum LogSection
    {
        /// <summary>
        /// The Description values are resource keys used to look up localized section titles, not
        /// display text.
        /// </summary>
        [Description("DESC_Profile")]
        Profile,
        [Description("DESC_CUI")]
        CUI,
        [Description("DESC_MNS")]
        MNS,
        [Description("DESC_Image")]
        Image,
        [Description("DESC_LineFile")]
        LineFile,
        [Description("DESC_UserLineFile")]
        UserLineFile,
        [Description("DESC_HatchFile")]
        HatchFile,
        [Description("DESC_UserHatchFile")]
        UserHatchFile,
        [Description("DESC_PgpFile")]
        PgpFile,
        [Description("DESC_General")]
        General,
        [Description("DESC_Import")]
        Import,
        [Description("DESC_Ribbon")]
        Ribbon,
        [Description("DESC_ToolPalette")]
        ToolPalette,
        [Description("DESC_ProfileStorage")]
        ProfileStorage,
        [Description("DESC_MaterialLibrary")]
        MaterialLibrary,
        [Description("DESC_ResetSettings")]
        ResetSettings,
        /// <summary>
        /// The suppression is tied to the full member name, so renaming this member would undo it.
        /// </summary>
        [Description("DESC_BackupSettings")]
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", Scope="member", Target="Autodesk.AutoCAD.CustomMigrator.LogSection.#BackupSettings", MessageId="Backup")]
        BackupSettings
    };

    static class NativeMethods
    {
        [DllImport("userdata.dll", CharSet = CharSet.Auto)]
        public static extern IntPtr acudGetProductUILanguage();
    }
}
