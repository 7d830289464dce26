using System;
using System.IO;
using System.Data;
using System.Collections.Generic;
using Microsoft.Win32;
using Autodesk.AutoCAD.Customization;

using System.Collections;
using System.Collections.Specialized;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Text;
using AcMnuParser;


namespace Autodesk.AutoCAD.CustomMigrator
{
    public class MachineRegEntry : RegEntry
    {
        private RegValuePairCollection _values;

        internal RegValuePairCollection Values
        {
            get { return _values; }
        }
                                                                       
        public MachineRegEntry()
        {
            _values = new RegValuePairCollection();
        }
        
        public MachineRegEntry( string nodeName, ProductInfo prodInfo  )
            : base( nodeName, prodInfo )
        {
            _values = new RegValuePairCollection();
        }

        internal override bool CreateDestinationEntry()
        {
           // The entry is queued in the data file's node list rather than written to the registry.
           // Sub-key listing later reads that list.
           _prodInfo.dataFile.RegNodes.Add( this );
           return true;
        }

        internal override void DeleteDestinationEntry()
        {
            return;
        }

        internal override bool ValidateSource()
        {
            RegistryKey key;
            // The node name may carry Wow6432Node from the machine key path, and the per-user hive
            // is opened without it.
            key = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey( NodeName ));
            if ( key == null )
                return false;
            key.Close();
            return true;
        }

        internal override bool WriteDestinationValue( ProfileMigrator profileMigrator, RegWalker.RegEntryAction action )
        {
            if ( NodeName == null )
                return false;

            bool ok = true;
            try
            {
                // Only string, DWORD and binary values are recorded. Any other type returns false
                // and is not added.
                switch ( CurrentValType )
                {
                    case ValType.String:
                        _values.Add( new RegValuePair(currentValueName, StringVal ) );
                        break;
                    case ValType.DWord:
                        _values.Add(new RegValuePair(currentValueName, DWordVal) );
                        break;
                    case ValType.Binary:
                        _values.Add(new RegValuePair(currentValueName, ArrayVal ) );
                        break;
                    default:
                        ok = false;
                        break;
                }
            }
            catch ( System.SystemException e )
            {
                string info = String.Format( "User does not have proper permission to write to this key. But they should because it is in HKCU. Name:{0} Msg:{1}", 
                    currentValueName, e.Message );
                // silently ignore the error and continue
            }
            return ok;
        }

        internal override StringCollection GetFiles( ProfileMigrator caller, String profileName )
        {
            // This routine looks to the source regentry to try to find the files for this regEntry.
            // No changes are made to this Machine regEntry.  That's what the CopyFiles routine does.
            // Count on the convention that if you are reading data from a regEntry source,
            // the regEntry.values collection will be filled only with what you read.
            // If you are trying to write destinations, the regEntry.values collection will be filled 
            // with null arrays that you later fill with files found on the dest machine and then write. 
            // When we later write to the destination, we will use null to signify that a file was 
            // not found (instead of writing an empty file, which is _not_ what we want)

            RegValuePair pair = _values.FindWithName(currentValueName);
            // Files that fail to extract are removed from the pair and logged one by one, and the
            // global error flag is set. Only the extracted files are returned.
            ZipExtractUtil.ExtractResult erec = ZipExtractUtil.ExtractFiles(_prodInfo.zipInt, pair.Files);
            if (erec.ContainsErrors)
            {
                Migrator.m_bErrors = true;
                foreach(string file in erec.FailedExtractFiles)
                {
                    pair.Files.Remove(file);
                    string message = string.Format(ProfileMigrator.LocalResources.GetString("ERROR_FILE_EXTRACT"), file);
                    caller.Logger.LogXMLElement(LogOperation.Registry, LogCategory.Error, message);
                }
                
            }
            return erec.ExtractedFiles;
        }
        internal override void CopyFiles(ProfileMigrator profileMigrator, RegValuePair sourceValue, StringCollection actualFilePaths)
        {
            #region Local Variable Declarations

            MigrationAppProfileTransRule rule;

            #endregion

            // An empty value name has nothing to attach files to, so no files are gathered.
            if (currentValueName == null || currentValueName.Length == 0)
                return;

            //
            // Iterate through the translation rules until there is a registry match.
            // then check that the value and extension are not null and make
            // sure that the value is a file name before we change the extention
            //
            for (int i = 0; i < profileMigrator.DestProfile.TransRule.Length; i++)
            {
                rule = profileMigrator.DestProfile.TransRule[i];

                //
                // Select Transmigration rules for path name registry keys for files from
                // transmigration rules.  Only some registry keys contain paths for files, not
                // all of them are for files.  We could have put files in the registry rule itself but
                // this was done to avoid overlapping registry path declarations.
                //
                if ( rule.Extension != null && RegKeyMatch(rule.SrcRegKey) )
                {
                    // Empty values and "." name no file or search path.
                    if (StringVal == null || StringVal.Length == 0 || StringVal == ".")
                        return;
                    
                    //
                    // First lets grab the registry value filespec
                    //
                    string fileSpec = StringVal;

                    //
                    // Make sure the filespec ends with the extension of the rule
                    //
                    string ruleExtension = "." + rule.Extension.ToLowerInvariant();
                    // The rule's extension is appended only when missing, so "acad" becomes
                    // "acad.cuix" for the existence test. The search-path branch still splits the
                    // raw value.
                    if (!fileSpec.ToLowerInvariant().EndsWith(ruleExtension, StringComparison.Ordinal))
                        fileSpec += ruleExtension;

                    //
                    // Next check to see if this is a file (multiple files are separated by semi-colon)
                    // if so check to see if the registry key value appears to be a single file or multiple files
                    //
                    if (fileSpec.Contains(";") || !File.Exists(fileSpec))
                    {
                        //
                        // OK, we are convinced now that the registry value contains the current search path
                        // information.  So lets iterate through the directories in the search path.
                        //

                        //
                        // Check for any resource registry key - for Tool Palette (Enterprise) Path (Support Search Path), Tool Palette (Enterprise) Path (Support Search Path), Tool Palette Path and Author Palette Path
                        //
                        bool isPaletteResourceKey = false;
                        // Palette path keys also collect the Images and Palettes subfolders, not
                        // just the directory itself.
                        if (RegKeyMatch(@"General\ToolPalettePath") || RegKeyMatch(@"General\AuthorPalettePath"))
                        {
                            isPaletteResourceKey = true;
                        }
                     
                        // Both splits are capped at 100 pieces, so any text past the 99th
                        // separator stays joined in the last piece.
                        foreach (string filenameExtension in rule.Extension.Split(new char[] { ';' }, 100))
                        {
                            foreach (string searchPath in StringVal.Split(new char[] { ';' }, 100))
                            {
                                // Empty pieces, as from "a;;b" or a trailing ";", are skipped.
                                if (searchPath.Length != 0)
                                {
                                    try
                                    {
                                        // The network check uses the environment-expanded path,
                                        // but the file list is built from the unexpanded piece.
                                        if (MigUtil.IsNetworkPath(_prodInfo.EnvVars.Expand(searchPath)) && !profileMigrator.IncludeNetworkedFiles)
                                            continue;

                                        string[] processedSearchFiles = null;

                                        // Check for the tool palette search path registry key
                                        if (isPaletteResourceKey)
                                        {
                                            processedSearchFiles = CreateToolPaletteFileList(searchPath, filenameExtension);
                                        }
                                        else
                                        {
                                            processedSearchFiles = CreateFileList(searchPath, filenameExtension);

                                        }

                                        if (processedSearchFiles != null)
                                        {
                                            // Add the files discovered to the zip interface and registry values
                                            foreach (string filepath in processedSearchFiles)
                                            {
                                                // Each file goes both into the archive and onto the
                                                // value's file list, so import can map the value
                                                // back to its files.
                                                _prodInfo.zipInt.addFileToZip(filepath);
                                                _values.FindWithName(currentValueName).Files.Add(filepath);
                                            }
                                        }
                                    } 
                                    catch(System.ArgumentException)
                                    {
                                        // For some reason setting support paths to weird and wonderful what very not networked paths causes exceptions that outwit debugging (or this code).
                                    }
                                }
                            }
                        }
                    }
                    else /* The registry value is a single file */
                    {
                        //
                        // First add the file referenced by the registry key to the file list   
                        //
                        _prodInfo.zipInt.addFileToZip(fileSpec);
                        // The file list is kept per value name, matched without regard to case by
                        // FindWithName.
                        _values.FindWithName(currentValueName).Files.Add(fileSpec);

                        //
                        // If it is a .cuix file, add .cuix file references (.cui's and fonts)
                        //
                        if ((RegKeyMatch(@"General Configuration\MenuFile") || RegKeyMatch(@"General Configuration\EnterpriseMenuFile")) && CurrentValType == ValType.String)
                        {
                            // This icky registry value could be in many formats:
                            // - part1.cui
                            // - part1.cui;part2.cui;part3.cui
                            // - partial1.cui, partial2.cui
                            CustomizationSection section = new CustomizationSection(StringVal);

                            // We need to handle these multiple formats, so we turn to the CuiLoader to split everything up for us
                            foreach (string partialCuiFile in section.PartialCuiFiles)
                            {
                                // Find the real installed cui menu
                                string fileName = Migrator.FindFirstDefaultSupportFile(_prodInfo.isAcad, partialCuiFile, _prodInfo.m_regRootKey);
                                if (File.Exists(fileName))
                                {
                                    _prodInfo.zipInt.addFileToZip(fileName);
                                    _values.FindWithName(currentValueName).Files.Add(fileName);
                                }
                            }
                        }
                    } 

                    break;
                }
            }

            return ;

        }
           
        /// <summary>
        /// Creates the tool palette file list - it copies palette files and the images used for the palette
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="extension">The extension.</param>
        /// <returns></returns>
        private string[] CreateToolPaletteFileList(string path, string extension)
        {
            // The image folders are searched for the fixed set bmp, jpg, png, gif and tif,
            // whatever the rule's extension.
            string palettesImagesFolder = Path.Combine("Palettes", "Images");

            var pairs = new[]
            {
                new { Path = path, Ext = extension },
                new { Path = Path.Combine(path, "Images"), Ext = "bmp;jpg;png;gif;tif" },

                new { Path = Path.Combine(path, "Palettes"), Ext = extension },
                new { Path = Path.Combine(path, palettesImagesFolder), Ext = "bmp;jpg;png;gif;tif" }
            };

            StringCollection processedSearchFiles = new StringCollection();
            foreach (var pair in pairs)
            {
                // Empty extension pieces are dropped here, unlike the split in CopyFiles.
                foreach (string currentExtension in pair.Ext.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    string[] newFiles = CreateFileList(pair.Path, currentExtension);
                    if (newFiles != null)
                    {
                        processedSearchFiles.AddRange(newFiles);
                    }
                }
            }

            // A null result from CreateFileList contributes nothing. When nothing is found the
            // result is an empty array, not null.
            string[] filepaths = new string[processedSearchFiles.Count];
            processedSearchFiles.CopyTo(filepaths, 0);
            return filepaths;
        }
        
        internal override StringCollection GetSrcValueNames()
        {
            StringCollection values = new StringCollection();
            foreach (RegValuePair value in _values)
            {
                values.Add( value.Name );
            }

            return values;
        }

        internal override object GetSrcValue(string valueName)
        {
            RegValuePair value;
            value = _values.FindWithName(valueName);
            // An unknown value name gives null, not an exception.
            if (value == null)
                return null;
            return value.Value;
        }

        internal override StringCollection GetSrcSubKeyNames()
        {
            StringCollection subKeys = new StringCollection();
            string compareStr = this.NodeName + @"\";
            foreach (RegEntry entry in _prodInfo.dataFile.RegNodes)
            {
                // Only direct children are returned. For node "A\B", the entry "A\B\C" gives "C",
                // while "A\B\C\D" is skipped and "A\BC" fails the prefix test because of the
                // trailing backslash.
                if (compareStr.Length < entry.NodeName.Length &&
                    entry.NodeName.ToLowerInvariant().StartsWith(compareStr.ToLowerInvariant(), StringComparison.Ordinal ))
                {
                    String substr = entry.NodeName.Substring(compareStr.Length);
                    if (!substr.Contains(@"\"))
                        subKeys.Add(substr);
                }
            }

            return subKeys;
        }

    }

    internal class RegValuePair
    {
        public String Name { get; internal set; }
        public Object Value { get; internal set; }

        public StringCollection Files { get; private set; }

        internal RegValuePair()
        {
            Files = new StringCollection();
        }
        public RegValuePair( String name, Object value )
            : this()
        {
            Name = name;
            Value = value;
        }
    }


    /// <summary>
    /// The collection keeps insertion order and allows duplicate names. FindWithName returns the
    /// first pair whose name matches without regard to case.
    /// </summary>
    internal class RegValuePairCollection : CollectionBase
    {
        public void Add( RegValuePair pair )
        {
            List.Add( pair );
        }

        public void Remove( int index )
        {
            List.RemoveAt(index);
        }

        public void Remove( RegValuePair pair ) 
        {
            // Removing a pair that is not present does nothing.
            if (List.Contains(pair))
                List.Remove(pair);
        }

        public RegValuePair this[ int index ]  
        {
            get 
            { 
                return ( RegValuePair ) List[ index ]; 
            }
            set
            {
                List[ index ] = value; 
            }
        }
            
        public void Insert(int index, RegValuePair value)
        {
            List.Insert(index, value);
        }
        public int IndexOf(RegValuePair value)
        {
            return List.IndexOf(value);
        }
        // Finds the pair whose name matches, ignoring case
        public RegValuePair FindWithName(String name)
        {
            foreach (RegValuePair pair in List)
            {
                if (String.Compare(pair.Name, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                    return pair;
            }
            return null;
        }

        public bool Contains(RegValuePair value)
        {
            return(List.Contains(value));
        }
        public void CopyTo(RegValuePair[] array, int index)
        {
            // Use the inner ArrayList's CopyTo method.
            List.CopyTo(array, index);
        }
    }


    /// <summary>
    /// Class used for storing log messages for each application setting.
    /// For example, it stores log messages of Common Folders setting,
    /// FileOpen location setting, etc.
    /// </summary>
    public class SummaryReportLogElement
    {
        #region Contructor
        /// <summary>
        /// Constructor used to create class instance for log element.
        /// </summary>
        /// <param name="operation">Type of application setting that is logged.</param>
        /// <param name="category">Error level.</param>
        /// <param name="message">Log message string.</param>
        public SummaryReportLogElement( LogOperation operation, SummaryReportLogCategory category, String message )
        {
            Operation = operation;
            Category = category;
            // A null message is stored as "", so Message is never null.
            if ( message == null )
                Message = "";
            else
                Message = message;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Property for reading/writing operation type
        /// </summary>
        public LogOperation Operation { get; set;}

        /// <summary>
        /// Property for reading/writing error category
        /// </summary>
        public SummaryReportLogCategory Category { get; set; }

        /// <summary>
        /// Property for reading/writing message string
        /// </summary>
        public string Message { get; set; }
        #endregion
    }

    /// <summary>
    /// class used for storing log messages for each
    /// profile that is being exported. Here, only profile
    /// specific sections are more than one per profile
    /// such as Custom dictionaries, printer configuration files, etc.
    /// </summary>
    public class SummaryReportLogSectionData
    {
        #region Constructor
        /// <summary>
        /// Constructor for SummaryReportLogSectionData
        /// </summary>
        public SummaryReportLogSectionData()
        {
            DictLogElements = new Dictionary<SummaryReportLogSection, List<SummaryReportLogElement>>();
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Method that adds the log element to the profile section.
        /// </summary>
        /// <param name="section">Profile section</param>
        /// <param name="operation">Type of application setting that is logged.</param>
        /// <param name="category">Error level.</param>
        /// <param name="message">Log message string.</param>
        public void AddXMLElement(SummaryReportLogSection section, LogOperation operation, SummaryReportLogCategory category, String message)
        {
            // An element is dropped when one with the same section, operation and category and a
            // case-insensitive equal message already exists. A null message never matches, so it
            // is always added.
            if (ContainsElement(section, operation, category, message))
                return;
            SummaryReportLogElement rec = new SummaryReportLogElement(operation, category, message);
            if (DictLogElements.ContainsKey(section))
            {
                DictLogElements[section].Add(rec);
            }
            else
            {
                List<SummaryReportLogElement> entries = new List<SummaryReportLogElement>();
                entries.Add(rec);
                DictLogElements.Add(section, entries);
            }
        }

        /// <summary>
        /// Verify if a log element is already contained in the log message list
        /// </summary>
        /// <param name="section">Category (Custom Dictionaries files, Bitmaps etc.)</param>
        /// <param name="operation">Registry, Copy file, delete file etc.</param>
        /// <param name="category">Log Category (Error, Message, Success etc.)</param>
        /// <param name="message">Log message</param>
        public bool ContainsElement(SummaryReportLogSection section, LogOperation operation, SummaryReportLogCategory category, String message)
        {
            if (!DictLogElements.ContainsKey(section))
                return false;

            foreach (SummaryReportLogElement element in DictLogElements[section])
            {
                if (element.Category == category &&
                    element.Operation == operation &&
                    message != null &&
                    element.Message.Equals(message, StringComparison.CurrentCultureIgnoreCase))
                    return true;
            }

            return false;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Log element list
        /// </summary>
        public Dictionary<SummaryReportLogSection, System.Collections.Generic.List<SummaryReportLogElement>> DictLogElements { get; private set; }
        #endregion
    }

    /// <summary>
    /// For different ToolPalettes may point to the same Custom Palette Locations
    /// So the log infomation hold on each tool palette should be indepedent.
    /// </summary>
    public class SummaryReportToolPaletteLogSectionData
    {
        #region Constructor

        /// <summary>
        /// Constructor for SummaryReportLogSectionData
        /// </summary>
        public SummaryReportToolPaletteLogSectionData()
        {
            DictLogElements = new Dictionary<string, List<SummaryReportLogElement>>();
        }

        #endregion
        #region Public methods

        /// <summary>
        /// Method that adds the log element to the profile section.
        /// </summary>
        /// <param name="schemeName">Tool Palette Scheme(Custom Palette/Built-in Palette Location) Name</param>
        /// <param name="operation">Type of application setting that is logged.</param>
        /// <param name="category">Error level.</param>
        /// <param name="message">Log message string.</param>
        public void AddXMLElement(string schemeName, LogOperation operation, SummaryReportLogCategory category, String message)
        {
            // Unlike the profile sections, there is no duplicate check here, so repeated messages
            // for one scheme are all kept.
            SummaryReportLogElement rec = new SummaryReportLogElement(operation, category, message);
            if (DictLogElements.ContainsKey(schemeName))
            {
                DictLogElements[schemeName].Add(rec);
            }
            else
            {
                List<SummaryReportLogElement> entries = new List<SummaryReportLogElement>();
                entries.Add(rec);
                DictLogElements.Add(schemeName, entries);
            }
        }

        #endregion
        #region Properties

        /// <summary>
        /// Log element list
        /// </summary>
        public Dictionary<string, List<SummaryReportLogElement>> DictLogElements { get; private set; }
        #endregion
    }

    /// <summary>
    /// Class used for storing all the log messages. 
    /// It stores some sample log messages that are idependent on
    /// the profile being exported. For example: country of origin, language, etc.
    /// It also stores all the profile specific log messages. Eg: error messages, palette logs, bitmaps used
    /// for each profile pane, etc.
    /// </summary>
    public class SummaryReportLogData
    {
        #region Constructor
        /// <summary>
        /// Constructor for SummaryReportLogData
        /// </summary>
        public SummaryReportLogData()
        {
            GeneralSections = new SummaryReportLogSectionData();
            DictProfileSections = new Dictionary<string, SummaryReportLogSectionData>();
            DictToolPaletteSections = new Dictionary<string, SummaryReportToolPaletteLogSectionData>();
            LineTypeSections = new SummaryReportLogSectionData();
            HatchPatternSections = new SummaryReportLogSectionData();
            PlotFilesSections = new SummaryReportLogSectionData();
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Method used to add a log message for single in-stance 
        /// data such as country of origin, etc.
        /// </summary>
        /// <param name="section">Category</param>
        /// <param name="operation">Registry, Copy file, delete file etc.</param>
        /// <param name="category">Log category (Error, message etc.)</param>
        /// <param name="message">Log message</param>
        public void AddGeneralXMLElement(SummaryReportLogSection section, LogOperation operation, SummaryReportLogCategory category, String message)
        {
            GeneralSections.AddXMLElement(section, operation, category, message);
        }

        /// <summary>
        /// Method that adds log element to profile section list
        /// </summary>
        /// <param name="profileName">Profile specific</param>
        /// <param name="section">Category</param>
        /// <param name="operation">Registry, Copy file, delete file etc.</param>
        /// <param name="category">Log category (Error, message etc.)</param>
        /// <param name="message">Log message</param>
        public void AddProfileXMLElement(string profileName, SummaryReportLogSection section, LogOperation operation, SummaryReportLogCategory category, String message)
        {
            // Messages without a profile name are silently dropped.
            if (string.IsNullOrEmpty(profileName))
                return;

            if (DictProfileSections.ContainsKey(profileName))
            {
                DictProfileSections[profileName].AddXMLElement(section, operation, category, message);
            }
            else
            {
                SummaryReportLogSectionData data = new SummaryReportLogSectionData();
                data.AddXMLElement(section, operation, category, message);
                DictProfileSections.Add(profileName, data);
            }
        }
        /// <summary>
        /// For different ToolPalettes may point to the same Custom Palette Locations
        /// So the log infomation hold on each tool palette is indepedent.
        /// </summary>
        /// <param name="profileName"></param>
        /// <param name="schemeName"></param>
        /// <param name="operation"></param>
        /// <param name="category"></param>
        /// <param name="message"></param>
        public void AddToolPaletteXMLElement(string profileName, string schemeName, LogOperation operation, SummaryReportLogCategory category, String message)
        {          
            // There is no empty-name check here: an empty profile name gets its own entry, and a
            // null one makes the dictionary throw.
            if (DictToolPaletteSections.ContainsKey(profileName))
            {
                DictToolPaletteSections[profileName].AddXMLElement(schemeName, operation, category, message);
            }
            else
            {
                SummaryReportToolPaletteLogSectionData data = new SummaryReportToolPaletteLogSectionData();
                data.AddXMLElement(schemeName, operation, category, message);
                DictToolPaletteSections.Add(profileName, data);
            }
        }
        
        /// <summary>
        /// Method used for adding log element to line type log section list
        /// </summary>
        /// <param name="section">Category</param>
        /// <param name="operation">Registry, Copy file, delete file etc.</param>
        /// <param name="category">Log category (Error, message etc.)</param>
        /// <param name="message">Log message</param>
        public void AddLineTypeXMLElement(SummaryReportLogSection section, LogOperation operation, SummaryReportLogCategory category, String message)
        {
            LineTypeSections.AddXMLElement(section, operation, category, message);
        }
        /// <summary>
        /// Method used for adding log element to hatch pattern log section list
        /// </summary>
        /// <param name="section">Category</param>
        /// <param name="operation">Registry, Copy file, delete file etc.</param>
        /// <param name="category">Log category (Error, message etc.)</param>
        /// <param name="message">Log message</param>
        public void AddHatchPatternXMLElement(SummaryReportLogSection section, LogOperation operation, SummaryReportLogCategory category, String message)
        {
            HatchPatternSections.AddXMLElement(section, operation, category, message);
        }
        /// <summary>
        /// Method used for adding log element to plot files log section list
        /// </summary>
        /// <param name="section">Category</param>
        /// <param name="operation">Registry, Copy file, delete file etc.</param>
        /// <param name="category">Log category (Error, message etc.)</param>
        /// <param name="message">Log message</param>
        public void AddPlotFilesXMLElement(SummaryReportLogSection section, LogOperation operation, SummaryReportLogCategory category, String message)
        {
            PlotFilesSections.AddXMLElement(section, operation, category, message);
        }
        #endregion

        #region Properties
        /// <summary>
        /// Dictionary of  profile log sections.
        /// </summary>
        public SummaryReportLogSectionData GeneralSections { get; set; }

        /// <summary>
        /// List of Profile specific sections
        /// </summary>
        public Dictionary<string, SummaryReportLogSectionData> DictProfileSections { get; private set; }

        /// <summary>
        /// List of profile specific with the key of profile name
        /// </summary>
        public Dictionary<string, SummaryReportToolPaletteLogSectionData> DictToolPaletteSections { get; private set; }

        /// <summary>
        /// List line type sections.
        /// </summary>
        public SummaryReportLogSectionData LineTypeSections { get; private set; }
        /// <summary>
        /// List hatch pattern sections.
        /// </summary>
        public SummaryReportLogSectionData HatchPatternSections { get; private set; }
        /// <summary>
        /// List plot file sections.
        /// </summary>
        public SummaryReportLogSectionData PlotFilesSections { get; private set; }
        #endregion
    }

    /// <summary>
    /// Util class that holds global instance of summary report log data.
    /// </summary>
    public static class SummaryReportLogUtil
    {
        #region Contructor
        
        static SummaryReportLogUtil()
        {
            // One shared instance collects all report data for the process. Assigning LogData
            // replaces it for every caller.
            LogData = new SummaryReportLogData();
        }

        #endregion

        #region Properties
        /// <summary>
        /// Log data instanse that stores all the logged data
        /// </summary>
        public static SummaryReportLogData LogData { get; set; }
        #endregion
    }
    
    /// <summary>
    /// Provides a automatic disposal mechanization to the object if they are created within a function body
    /// to let the compiler automatically deal with will be more effective
    /// Only support IDisposable interface object
    /// </summary>
    public sealed class DisposableContainer : IDisposable
    {
        IList<IDisposable> m_objectList = new List<IDisposable>();
        /// <summary>
        /// Add a object which inherited from IDisposable into the container
        /// </summary>
        /// <param name="disposable"></param>
        public void AddDisposableObject(IDisposable disposable)
        {
            if (disposable == null)
                return;

            // Duplicates are skipped so that no object is disposed twice. Objects are disposed in
            // the order they were added.
            if ( !m_objectList.Contains(disposable) )
                m_objectList.Add(disposable);
        }

        public void Dispose()
        {
            foreach (IDisposable objectItem in m_objectList)
            {
                objectItem.Dispose();
            }

            // Clearing the list makes a second Dispose call do nothing.
            m_objectList.Clear();
        }
    }
}
