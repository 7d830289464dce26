/*
 * Holds the run configuration as a DataContract document, and adds a helper that downloads the
 * XPerf logger settings from the intake service. ReadFromStream and WriteToStream use the same
 * serializer, so a written Config reads back under the same member names.
 */
namespace PerfMonAgent.DataContract
{
    using System;
    using System.IO;
    using System.Net;
    using System.Runtime.Serialization;
    using Properties;
    using Utility;
    using Logging=Utility.Logging;

    [DataContract]
    class Config
    {
        [DataMember(Name = "UserId")]
        public string UserId { get; set; }
        [DataMember(Name = "ProcessId")]
        public int ProcessId { get; set; }
        [DataMember(Name = "MergedLogFileName")]
        public string MergedLogFileName { get; set; }
        [DataMember(Name = "LoggerSettings")]
        public XPerfSettings LoggerSettings { get; set; }
        [DataMember(Name = "Vernum")]
        public string Vernum { get; set; }
        [DataMember(Name = "DoNotSend")]
        public bool DoNotSend { get; set; }
        [DataMember(Name = "Authentication")]
        public string Authentication { get; set; }
        [DataMember(Name = "AnalyzeOnly")]
        public bool AnalyzeOnly { get; set; }
        [DataMember(Name = "ResultFile")]
        public string ResultFile { get; set; }
        [DataMember(Name = "Cancel")]
        public bool Cancel { get; set; }
        [DataMember(Name = "UPIData")]
        public string UPIData { get; set; }

        /// <summary>
        /// These defaults hold only for instances created with new. DataContractSerializer does not
        /// run this constructor when reading, so absent members come back as 0, false or null.
        /// </summary>
        public Config()
        {
            ProcessId = 0;
            AnalyzeOnly = false;
            Cancel = false;
        }

        public static Config ReadFromStream(Stream stream)
        {
            DataContractSerializer serializer = new DataContractSerializer(typeof(Config));
            return (Config)serializer.ReadObject(stream);
        }

        public static void WriteToStream(Stream stream, Config config)
        {
            DataContractSerializer serializer = new DataContractSerializer(typeof(Config));
            serializer.WriteObject(stream, config);
        }

        /// <summary>
        /// Returns kOk with settings filled. A non-kOk code from WebMinion, such as
        /// kProxyAuthenticationRequired, is passed on. A null parse result or any exception,
        /// including a rethrown WebException, becomes kNoConfig with settings left null.
        /// </summary>
        public static ReturnCode GetXPerfSettingsFromHost(out XPerfSettings settings)
        {
            settings = null;
            try
            {
                var uriBuilder = new UriBuilder(Settings.Default.IntakeHost);
                uriBuilder.Path = Settings.Default.XperfArgPath;
                // Only the path is traced here, not the host.
                Logging.TraceMessage("Getting XPerf settings from " + uriBuilder.Path.ToString());

                WebMinion minion = new WebMinion();
                WebResponse response = null;
                var retCode = minion.GetResponse(uriBuilder.Uri, out response);
                if (retCode != ReturnCode.kOk)
                    return retCode;
                
                settings = XPerfSettings.ReadFromJSONStream(response.GetResponseStream());
                if (settings == null)
                    return ReturnCode.kNoConfig;
            }
            catch (Exception ex)
            {
                Logging.ReportException(ex);
                return ReturnCode.kNoConfig;
            }
            return ReturnCode.kOk;
        }
    }
}
