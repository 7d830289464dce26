/*
 * Runs a standalone index extraction for one drawing file. IndexingOptions reads a JSON parameter
 * file and environment variables to find the input drawing, a timeout and the two output JSON
 * paths. IndexExtractor checks those options, opens the drawing through Extractor, collects
 * file-level properties and deep-index object data, and passes both to Utils for property-database
 * serialization; when ACPLATFORM is set it also writes them as JSON. HostService answers the
 * runtime's host callbacks, chiefly locating support files through the Win32 SearchPath call.
 * ElapsedTimer, ElapsedTimerRunner and OperationTimer time the run and build its begin and end log
 * lines.
 */
using System;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Reflection;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;
using System.IO;
using Connect.Extraction.Extractors.AutoCADExtractor;

namespace AcadIndexDataExtractor
{
    // Used for performance analysis.
    //
    internal class ElapsedTimer
    {
        /// <summary>
        /// Counts Stop calls, while the stopwatch adds up every Start/Stop interval until Clear, so
        /// Milliseconds is the total time over Count intervals.
        /// </summary>
        private uint m_count = 0;
        private System.Diagnostics.Stopwatch m_sw = null;
        private string m_text = null;
        
        public ElapsedTimer(string text)
        {
            this.m_sw = new System.Diagnostics.Stopwatch();
            this.m_text = text;
        }
        
        /// <summary>
        /// Stopwatch.Reset also stops the watch, so an interval still running is dropped and does
        /// not add to Count.
        /// </summary>
        public void Clear()
        {
            this.m_count = 0;
            this.m_sw.Reset();
        }

        public uint Count => this.m_count;
        
        // Elapsed milliseconds as uint64 value.
        //
        public ulong Milliseconds => (ulong) this.m_sw.ElapsedMilliseconds;

        /// <summary>
        /// Stop runs in finally, so when the action throws, the interval is still recorded and
        /// Count still goes up before the exception continues.
        /// </summary>
        public void RunAction(Action action)
        {
            try
            {
                this.Start();
                action();
            }
            finally
            {
                this.Stop();
            }
        }
        
        /// <summary>
        /// Works like RunAction but passes back func's result; the finally block stops the timer
        /// after that value is computed and before it reaches the caller.
        /// </summary>
        public T_RESULT RunFunc<T_RESULT>(Func<T_RESULT> func)
        {
            try
            {
                this.Start();
                return func();
            }
            finally
            {
                this.Stop();
            }
        }
        
        public void Start()
        {
            this.m_sw.Start();
        }
        
        /// <summary>
        /// Count goes up on every call, even when the stopwatch was not running, since
        /// Stopwatch.Stop is then a no-op but the increment is not.
        /// </summary>
        public void Stop()
        {
            this.m_sw.Stop();
            this.m_count++; // Count of timed iterations.
        }

        public string Text => this.m_text;
    }

    // Helper class to stop timing when exiting a code block.
    //
    internal class ElapsedTimerRunner: IDisposable
    {
        private ElapsedTimer m_et = null;

        /// <summary>
        /// Starts timing as soon as it is built; put it in a using block so Dispose stops the timer
        /// when the block exits, including by exception.
        /// </summary>
        public ElapsedTimerRunner(ElapsedTimer et)
        {
            this.m_et = et;
            this.m_et.Start();
        }

        public void Dispose()
        {
            this.m_et.Stop();
        }
    }

    // Used for performance analysis.
    //
    internal class OperationTimer
    {
        /// <summary>
        /// When m_id is null or empty, both messages leave out the Id field.
        /// </summary>
        private ElapsedTimer m_elapsed;
        private string m_id;

        public OperationTimer(string text)
        {
            this.m_elapsed = new ElapsedTimer(text);
        }
        
        /// <summary>
        /// With text "EXTRACTINDEX" and no Id, the result is: OperationTimer: Begin:
        /// Operation="EXTRACTINDEX".
        /// </summary>
        public string BeginMessage()
        {
            var msg = new System.Text.StringBuilder();
            msg.AppendFormat("OperationTimer: Begin: Operation={0}", MakeQuoted(m_elapsed.Text));
            if (!string.IsNullOrEmpty(this.m_id))
            {
                msg.AppendFormat(" Id={0}", MakeQuoted(this.m_id));
            }
            return msg.ToString();
        }
        
        /// <summary>
        /// Reads Count and Milliseconds when called; after one timed run of 1500 ms it ends with
        /// Count="1" DurationMilliseconds="1500".
        /// </summary>
        public string EndMessage()
        {
            var msg = new System.Text.StringBuilder();
            msg.AppendFormat("OperationTimer: End: Operation={0}", MakeQuoted(m_elapsed.Text));
            if (!string.IsNullOrEmpty(this.m_id))
            {
                msg.AppendFormat(" Id={0}", MakeQuoted(this.m_id));
            }
            msg.AppendFormat(" Count={0}", MakeQuoted(this.m_elapsed.Count.ToString()));
            msg.AppendFormat(" DurationMilliseconds={0}", MakeQuoted(this.m_elapsed.Milliseconds.ToString()));
            return msg.ToString();
        }

        public string Id
        {
            get
            {
                return this.m_id;
            }
            set
            {
                this.m_id = value;
            }
        }

        public ElapsedTimer Elapsed => this.m_elapsed;
        
        private string MakeQuoted(string text)
        {
            // A null or empty value is written as "<null>" inside the quotes.
            return string.Format("\"{0}\"", string.IsNullOrEmpty(text) ? "<null>" : text);
        }
    }

    /// <summary>
    /// Supplies the host callbacks the runtime uses when it runs without a full application: file
    /// lookup, root folders and registry keys. Most of the root and key values switch on
    /// IsBuildEnvironment.
    /// </summary>
    public class HostService : HostApplicationServices
    {
        /// <summary>
        /// Returns the length of the path it finds and copies that path into lpBuffer; a zero
        /// return is read as not found.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "SearchPath")]
        private static extern int SearchPath(string lpPath, string lpFileName, string lpExtension, int nBufferLength, StringBuilder lpBuffer, out IntPtr lpFilePart);

        public override string FindFile(string fileName, Database database, FindFileHint hint)
        {
            string searchExtension = null;
            bool bIsFont = false;

            // Picks a default extension from the hint; SearchPath adds it only when fileName has
            // no extension of its own. FontFile and other hints leave it null, so the name is
            // searched exactly as given.
            switch (hint)
            {
                #region Handle Hint
                case FindFileHint.CompiledShapeFile:
                    searchExtension = ".shx";
                    bIsFont = true;
                    break;
                case FindFileHint.TrueTypeFontFile:
                    searchExtension = ".ttf";
                    bIsFont = true;
                    break;
                case FindFileHint.PatternFile:
                    searchExtension = ".pat";
                    break;
                case FindFileHint.ArxApplication:
                    searchExtension = ".dbx";
                    break;
                case FindFileHint.FontMapFile:
                    searchExtension = ".fmp";
                    break;
                case FindFileHint.XRefDrawing:
                    searchExtension = ".dwg"; // NO alternative extensions: .dwg, .dws, .dwt.
                    break;
                case FindFileHint.FontFile:
                    // fall thru...
                default:
                    break;
                #endregion
            } // switch

            // Capacity and maximum are both 260 characters, which matches the nBufferLength passed
            // to every SearchPath call below.
            StringBuilder buffer = new StringBuilder(260, 260);

            IntPtr filePart;

            string locRootFolder = null;

            // When searching for font files, add the "\fonts" subfolder
            // to the location of the root folder to search.
            // Other types of files will be searched in the app' root folder
            // and in the folder where the drawing file with this xref resides.
            if (bIsFont)
            {
                // If LocalRootFolder is null or empty, locRootFolder stays null and SearchPath
                // falls back to the system's standard search order.
                string FinalLocRootFolder = LocalRootFolder;
                if (!string.IsNullOrEmpty(FinalLocRootFolder))
                {
                    locRootFolder = FinalLocRootFolder + "\\fonts";
                }
            }

            // Search in the specific locations ...
            bool found = SearchPath(locRootFolder, fileName, searchExtension, 260, buffer, out filePart) != 0;
            // The fallbacks run in a fixed order: the working database's drawing folder, then the
            // executing assembly's folder, then LocalRootFolder. The first match wins and leaves
            // its full path in buffer.
            if (!found)
            {
                // 1. the filename may contain more subfolders beyound
                // the location of the currently opened document.
                // 2. try to find it at the actual location of this app
                string fileNameSearch = fileName;
                string folderName = "";
                if (HostApplicationServices.WorkingDatabase != null)
                {
                    folderName = Path.GetDirectoryName(HostApplicationServices.WorkingDatabase.Filename);
                    // A relative name is joined to the drawing's folder, so "xrefs\a.dwg" with the
                    // drawing in C:\proj is searched as C:\proj\xrefs\a.dwg. A rooted name is
                    // searched as given.
                    if (!Path.IsPathRooted(fileName))
                    {
                        string localFileFolder = Path.GetDirectoryName(fileName);
                        fileNameSearch = Path.Combine(folderName, fileName);
                    }

                    found = SearchPath(folderName, fileNameSearch, searchExtension, 260, buffer, out filePart) != 0;
                }
                if (!found)
                {
                    // This step and the next search the original fileName, not the name joined to
                    // the drawing folder.
                    folderName = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                    found = SearchPath(folderName, fileName, searchExtension, 260, buffer, out filePart) != 0;
                }

                // 2. try to find it in the application's root folder
                if (!found)
                {
                    folderName = LocalRootFolder;
                    found = SearchPath(folderName, fileName, searchExtension, 260, buffer, out filePart) != 0;
                }

                if (!found)
                {
                    // Returning null tells the runtime that no file was found.
                    return null;
                }
            }

            return buffer.ToString();
        }
        
        // Package Worker overrides:
        public override string LocalRootFolder
        {
            get
            {
                // In the build environment the value comes from the exedir variable, which is null
                // when that variable is unset; otherwise it is a fixed install path.
                if (IsBuildEnvironment())
                {
                    return System.Environment.GetEnvironmentVariable("exedir");
                }
                else
                {
                    return ("c:\\Program Files\\Autodesk\\AutoCAD 2015");
                }
            }
        }

        public override string RoamableRootFolder
        {
            get
            {
                if (IsBuildEnvironment())
                {
                    return System.Environment.GetEnvironmentVariable("exedir");
                }
                else
                {
                    return ("c:\\Program Files\\Autodesk\\AutoCAD 2015");
                }
            }
        }

        public override string MachineRegistryProductRootKey
        {
            get
            {
                // Both ObjectDBX keys return the same path in every environment.
                return @"SOFTWARE\Autodesk\ObjectDBX\R20.0";
            }
        }

        public override string UserRegistryProductRootKey
        {
            get
            {
                return @"SOFTWARE\Autodesk\ObjectDBX\R20.0";
            }
        }

        /// <summary>
        /// This and AcadUserRegistryProductRootKey are extra members, not overrides. Build and
        /// non-build values differ only in the product suffix.
        /// </summary>
        public string AcadMachineRegistryProductRootKey
        {
            get
            {
                if (IsBuildEnvironment())
                {
                    return @"SOFTWARE\Autodesk\AutoCAD\R20.0\ACAD-E001:409";
                }
                else
                {
                    return @"SOFTWARE\Autodesk\AutoCAD\R20.0\ACAD-E004:409";
                }
            }
        }

        public string AcadUserRegistryProductRootKey
        {
            get
            {
                if (IsBuildEnvironment())
                {
                    return @"SOFTWARE\Autodesk\AutoCAD\R20.0\ACAD-E001:409";
                }
                else
                {
                    return @"SOFTWARE\Autodesk\AutoCAD\R20.0\ACAD-E004:409";
                }
            }
        }

        #region ExifQuick Methods

        /// <summary>
        /// True only when ACPLATFORM holds a non-empty value. When it is unset,
        /// GetEnvironmentVariable returns null, .Length throws, and the catch returns false.
        /// </summary>
        private bool IsBuildEnvironment()
        {
            try
            {
                //get build ENV variable
                return (System.Environment.GetEnvironmentVariable("ACPLATFORM").Length > 0) ? true : false;
            }
            catch
            {
                return false;
            }
        }

        #endregion
    }

    // Container for options for the index operation.
    //
    public class IndexingOptions
    {
        /// <summary>
        /// Holds the resolved input and output paths, the timeout and the validity flag. m_isValid
        /// becomes true only when CommonInit passes every check.
        /// </summary>
        private string m_docDataFileName;
        private string m_indexFileName;
        /// <summary>
        /// Instance field initializers run before any constructor body, so the DWGEXTRACTORTIMEOUT
        /// default is set first and CommonInit may then replace it with the parameter file's
        /// ExtractorTimeout.
        /// </summary>
        private uint m_maxSeconds = GetDefaultTimeout();
        private bool m_isValid;
        private WorkerParams m_workerParams;

        private IndexingOptions()
        {
        }

        /// <summary>
        /// Reads through m_workerParams, which is set only once CommonInit gets past its
        /// empty-argument check, so check IsValid before using these values.
        /// </summary>
        public string FileToIndex => m_workerParams.MainInputFilePath;
        public string IndexFileName => m_indexFileName;
        public string DocumentDataIndexFileName => m_docDataFileName;
        public uint MaxSeconds
        {
            get => this.m_maxSeconds;
            set => this.m_maxSeconds = value;
        }
        /// <summary>
        /// Both static flags come from s_extractorParams, which is loaded once per process when the
        /// type is first used.
        /// </summary>
        public static bool IsDebuggingCoreConsole => s_extractorParams.IsDebuggingCoreConsole;
        public static bool IsRunningDWFToF2D => s_extractorParams.IsRunningDWFToF2D;
        public bool IsValid => this.m_isValid;
        public WorkerParams WorkerParams => m_workerParams;

        public IndexingOptions(
            WorkerMessenger messenger,
            string dwgFileName,
            string indexJsonFile)
        {
            CommonInit(messenger, dwgFileName, indexJsonFile);
        }

        /// <summary>
        /// Builds its own messenger for the setup log and disposes it as soon as CommonInit
        /// returns.
        /// </summary>
        public IndexingOptions(
            string dwgFileName,
            string indexJsonFile)
        {
            using
            (WorkerMessenger messenger = new WorkerMessenger())
            {
                this.CommonInit(messenger, dwgFileName, indexJsonFile);
            }
        }

        public IndexingOptions(string xmlFileName)
        {
        }

        public bool setFromXmlDocument(System.Xml.XmlDocument optionDocsXml)
        {
            return false;
        }
        

        /// <summary>
        /// Runs its checks in order and returns at the first failure, leaving IsValid false. Fields
        /// set before that failure, such as m_workerParams and m_maxSeconds, keep their new values.
        /// </summary>
        private void CommonInit(WorkerMessenger messenger, string dwgFileName, string indexJsonFile)
        {
            if (string.IsNullOrEmpty(indexJsonFile))
            {
                messenger.LogMessage(string.Format("{0}: Empty or null parameter file argument.", "IndexingOptions.CommonInit"));
                return;
            }

            this.m_workerParams = new WorkerParams(indexJsonFile, dwgFileName);

            {
                // A null timeout keeps the default from the environment variable.
                uint? timeout = this.m_workerParams.IndexParams.ExtractorTimeout;
                if (timeout != null)
                {
                    messenger.LogMessage(string.Format("{0}: Using timeout value ({1}) from file: {2}", "IndexingOptions.CommonInit", timeout.Value, indexJsonFile));
                    this.m_maxSeconds = timeout.Value;
                }
            }

            if (!File.Exists(this.m_workerParams.MainInputFilePath))
            {
                messenger.LogMessage(string.Format("{0}: Missing MainInputFilePath: {1}", "IndexingOptions.CommonInit", this.m_workerParams.MainInputFilePath));
                return;
            }

            {
                // The working folder is the parameter file's own folder; OutputFolderPath, used
                // below, is not checked here.
                string outputFolder = Path.GetDirectoryName(this.m_workerParams.ParamFilePath);
                if (!Directory.Exists(outputFolder))
                {
                    messenger.LogMessage(string.Format("{0}: Missing working folder: {1}", "IndexingOptions.CommonInit", outputFolder));
                    return;
                }
            }

            {
                string outputFolder = this.m_workerParams.OutputFolderPath;

                // Fixed output names: ExtractIndexImp writes file-level data to item.json and
                // deep-index data to elements.json.
                this.m_docDataFileName = Path.Combine(outputFolder, "item.json");
                this.m_indexFileName = Path.Combine(outputFolder, "elements.json");
            }

            this.m_isValid = true;
        }
        
        // returned value is in seconds
        private static uint GetDefaultTimeout()
        {
            // An unset or unparsable value such as "abc" or "-5" gives 0; "120" gives 120.
            uint maxNumberOfSeconds = 0;
            string envTimeout = Environment.GetEnvironmentVariable("DWGEXTRACTORTIMEOUT");
            if (envTimeout != null)
            {
                uint timeoutResult = 0;
                if (uint.TryParse(envTimeout, out timeoutResult))
                {
                    maxNumberOfSeconds = timeoutResult;
                }
            }

            return maxNumberOfSeconds;
        }

        /// <summary>
        /// Settings come from one source, in order of precedence: the ACADDWGEXTRACTORPARAMS text,
        /// then dwgextractor.json in the executable folder, then AcShareView.json there, then
        /// built-in defaults.
        /// </summary>
        private static DWGExtractorParams GetExtractorParams()
        {
            DWGExtractorParams extractorParams = null;

            var extractorParamsText = System.Environment.GetEnvironmentVariable("ACADDWGEXTRACTORPARAMS");
            if (!string.IsNullOrEmpty(extractorParamsText))
            {
                using
                (MemoryStream  ms = new MemoryStream())
                {
                    // UnicodeEncoding.GetBytes gives UTF-16 little-endian bytes with no byte-order
                    // mark. Position is reset to 0 so ReadStream reads from the start.
                    Byte[] bytes = new UnicodeEncoding().GetBytes(extractorParamsText);
                    ms.Write(bytes, 0, bytes.Length);
                    ms.Position = 0;

                    extractorParams = DWGExtractorParams.ReadStream(ms);
                }
            }
            else
            {
                string exePath = Utils.GetExecutablePath();

                string configFile = Path.Combine(exePath, "dwgextractor.json");
                if (!System.IO.File.Exists(configFile))
                {
                    configFile = Path.Combine(exePath, "AcShareView.json");
                    if (!System.IO.File.Exists(configFile))
                    {
                        configFile = null;
                    }
                }

                if (configFile is not null)
                {
                    using
                    (FileStream fs = new FileStream(configFile, System.IO.FileMode.Open, System.IO.FileAccess.Read))
                    {
                        extractorParams = DWGExtractorParams.ReadStream(fs);
                    }
                }
                else
                {
                    // no file present, use defaults.
                    extractorParams = new DWGExtractorParams();
                }
            }

            return extractorParams;
        }

        /// <summary>
        /// Set by the static initializer, so an exception from ReadStream shows up as a
        /// TypeInitializationException the first time the type is used.
        /// </summary>
        private static DWGExtractorParams s_extractorParams = GetExtractorParams();
    }

    /// <summary>
    /// Offers two entry points. PublishGraphicsAndExtractProperties delegates to Utils under the
    /// options' timeout, and ExtractIndex does the property and deep-index extraction in-process.
    /// </summary>
    public class IndexExtractor
    {
        public IndexExtractor() { }

        ~IndexExtractor()
        {
        }

        public IndexingOptions Options {get;set;}

        public IndexExtractor(IndexingOptions InitOptions)
        {
            this.Options = InitOptions;
        }
        
        /// <summary>
        /// Registers the host service with ACADIndexer, then initializes App, RuntimeSystem and
        /// DwgIndxRuntime in that order, runs the publish step, and terminates App and then
        /// DwgIndxRuntime.
        /// </summary>
        public int PublishGraphicsAndExtractPropertiesFromNativeApp()
        {
            HostService HostManager = new HostService();
            ACADIndexer.m_hostService = HostManager;

            var DwgFileIndexApplication = new Autodesk.AutoCAD.DwgIndx.App();
            DwgFileIndexApplication.Initialize();

            // The current thread's UI culture LCID is passed as the runtime's language.
            RuntimeSystem.Initialize(HostManager,
                    System.Threading.Thread.CurrentThread.CurrentUICulture.LCID);

            DwgIndxRuntime.Initialize(HostManager);

            int exitCode = this.PublishGraphicsAndExtractProperties();

            DwgFileIndexApplication.Terminate();

            DwgIndxRuntime.Terminate();

            return exitCode;
        }

        /// <summary>
        /// Refuses to run inside AutoCAD or the core console, or with missing or invalid options.
        /// The first failing check sets the status; for example, null Options gives
        /// INVALID_ARGUMENT_OPTIONS_INVALID with "invalid-argument-options-null".
        /// </summary>
        public int PublishGraphicsAndExtractProperties()
        {
            IndexErrorCodes status = IndexErrorCodes.SUCCESS;
            string message = string.Empty;

            using
            (WorkerMessenger messenger = new WorkerMessenger())
            {
                if (Utils.IsAutoCAD())
                {
                    status = IndexErrorCodes.INTERNAL_ERROR;
                    message = "internal-error-is-autocad";
                }
                else if (Utils.IsCoreConsole())
                {
                    status = IndexErrorCodes.INTERNAL_ERROR;
                    message = "internal-error-is-core-console";
                }
                else if (this.Options == null)
                {
                    status = IndexErrorCodes.INVALID_ARGUMENT_OPTIONS_INVALID;
                    message = "invalid-argument-options-null";
                }
                else if (!this.Options.IsValid)
                {
                    status = IndexErrorCodes.INVALID_ARGUMENT_OPTIONS_INVALID;
                    message = "invalid-argument-options-invalid";
                }

                if (status != IndexErrorCodes.SUCCESS)
                {
                    messenger.LogError(string.Format("{0}: status={1} message={2}", "dwgindx-indexextractor-publishgraphicsandextractproperties", status, message));
                    return (int)status;
                }

                // Passes back the exit code from Utils unchanged, after logging it.
                int exitCode = Utils.PublishGraphicsAndExtractProperties(this.Options.WorkerParams, this.Options.MaxSeconds, IndexingOptions.IsDebuggingCoreConsole);
                messenger.LogMessage(string.Format("{0}: utils-publishgraphicsandextractproperties: {1}", "dwgindx-indexextractor-publishgraphicsandextractproperties", exitCode));
                return exitCode;
            }
        }

        /// <summary>
        /// Times one ExtractIndexImp call with a new timer, so the end message always shows
        /// Count="1" together with its duration.
        /// </summary>
        public int ExtractIndex()
        {
            int exitCode = (int)IndexErrorCodes.SUCCESS;

            OperationTimer timer = new OperationTimer("EXTRACTINDEX");

            Utils.DisplayString(string.Format("\n{0}\n", timer.BeginMessage()));

            // if the Properties are not shared to DB, inform the user they might need to do so manually
            if (!Utils.ShareProperties())
                Utils.DisplayString("\nINFO: Properties are not shared. Please run PUBLISHCTL and share properties.\n");

            // If ExtractIndexImp throws, Dispose still stops the timer, but the exception skips
            // the end message.
            using (new ElapsedTimerRunner(timer.Elapsed))
            {
                exitCode = ExtractIndexImp();
            }

            Utils.DisplayString(string.Format("\n{0}\n", timer.EndMessage()));

            

            return exitCode;
        }
        
        #region Private methods
        
        #region ExifQuick Methods

        private bool IsBuildEnvironment()
        {
            try
            {
                //get build ENV variable
                return (System.Environment.GetEnvironmentVariable("ACPLATFORM").Length > 0) ? true : false;
            }
            catch
            {
                return false;
            }
        }

        #endregion
        

        #region Extractor Helper Methods

        /// <summary>
        /// Opens the drawing, reads file data and deep-index data, writes them out, and closes the
        /// drawing. Each failure maps to its own IndexErrorCodes value.
        /// </summary>
        private int ExtractIndexImp()
        {
            if (this.Options == null || !this.Options.IsValid)
            {
                return (int)IndexErrorCodes.INVALID_ARGUMENT_OPTIONS_INVALID;
            }

            WorkerParams workerParams = this.Options.WorkerParams;
            string paramFileName = workerParams.ParamFilePath;
            string dwgFileName = workerParams.MainInputFilePath;

            // This runs before the try, so an exception here skips the catch below. ResetJobData
            // is called only on the failure paths.
            Utils.InitializeJobData(paramFileName, dwgFileName);

            try
            {
                var Extractor = new Extractor();
                // When the drawing cannot be opened, job data is reset and OPEN_DWG_FILE_FAIL is
                // returned, with no invalid-file metadata written.
                if (!Extractor.OpenDwgFile(dwgFileName))
                {
                    Utils.ResetJobData();

                    return (int)IndexErrorCodes.OPEN_DWG_FILE_FAIL;
                }

                var indexProperties = Extractor.GetFileData(dwgFileName);
                var deepIndexObjectData = Extractor.GetDeepIndexObjectData(dwgFileName, null);

                // The JSON files are written only in the build environment; the property-database
                // step below runs in every case.
                if (IsBuildEnvironment())
                {
                    JSONSerializer Serializer = new JSONSerializer();
                    // UTF-8 with no byte-order mark, and invalid bytes are replaced instead of
                    // throwing.
                    UTF8Encoding encoding = new UTF8Encoding(encoderShouldEmitUTF8Identifier: false, throwOnInvalidBytes: false);

                    // FileMode.Create overwrites any file already at that path.
                    StreamWriter writer = new StreamWriter(File.Open(this.Options.DocumentDataIndexFileName, System.IO.FileMode.Create), encoding);
                    Serializer.SerializeFileData(writer, indexProperties);
                    writer.Close();

                    writer = new StreamWriter(File.Open(this.Options.IndexFileName, System.IO.FileMode.Create), encoding);
                    JSONSerializer Serializer2 = new JSONSerializer();
                    Serializer2.SerializeDeepIndex(writer, deepIndexObjectData);
                    writer.Close();
                }

                Utils.SerializeToPropertyDb(paramFileName, dwgFileName, indexProperties, deepIndexObjectData);

                Extractor.CloseDwgFile();
            }
            catch
            {
                // Any exception in the try, including one from serialization, ends up here:
                // invalid-file metadata is written and job data reset, and CloseDwgFile is
                // skipped.
                Utils.BuildMetadataInvalidFile(dwgFileName, paramFileName);
                Utils.ResetJobData();
                return (int)IndexErrorCodes.FAILURE_WHILE_EXTRACTING_INDEX;
            }

            return (int)IndexErrorCodes.SUCCESS;
        }
        
        #endregion // Extractor Helper Methods

        #endregion // Private methods
    }
}
