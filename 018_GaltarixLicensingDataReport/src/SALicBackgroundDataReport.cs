/*
 * Samples per-license volume counters from the licensing interface at a fixed interval and writes
 * them as rows through SqlReportWriter. Start reads a connection string and an interval from a
 * config file beside the assembly. It creates the single shared instance only when a connection
 * string is present. The base worker then calls DoWork, which logs a start event the first time
 * and a logging event afterwards. Each report keeps the previous sample in _usages so that
 * LogUsages can turn cumulative volumes into per-interval deltas. Stop writes a final stop event,
 * then disposes and clears the instance.
 */
namespace Galtarix.Licensing.DataReport
{
    using System;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Data.SqlClient;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Net.Sockets;
    using System.Reflection;
    using System.Threading;

    using Galtarix.SAL.Common;
    using Galtarix.SAL.SALicImpLib;

    using Microsoft.Practices.TransientFaultHandling;

    internal sealed class LogSettingsSection : ConfigurationSection
    {
        /// <summary>
        /// Values outside one minute to twenty-four hours fail validation when the section is read;
        /// when the attribute is absent the four-hour default applies.
        /// </summary>
        [TimeSpanValidator(MinValueString = "0:1:0", MaxValueString = "24:0:0")]
        [ConfigurationProperty("LogTimeSpan", DefaultValue = "4:0:0", IsRequired = false)]
        internal TimeSpan LogTimeSpan
        {
            get
            {
                // The value is kept in the base section's property collection under an encoded
                // key, and the setter writes to the same key.
                return (TimeSpan)base[StringDecoder.Decode("ᒵᓘᓐᒽᓒᓖᓎᒼᓙᓊᓗ")];
            }

            set
            {
                base[StringDecoder.Decode("ᒵᓘᓐᒽᓒᓖᓎᒼᓙᓊᓗ")] = value;
            }
        }

        /// <summary>
        /// ReadConfiguration uses this when the file or section is missing or fails to load; it
        /// equals the attribute's four-hour default.
        /// </summary>
        internal static readonly TimeSpan DefaultInterval = new TimeSpan(4, 0, 0);
    }

    internal class SALicBackgroundDataReport : SABackgroundWorker
    {
        public const string StartEvent = "Start";

        public const string StopEvent = "Stop";

        public const string LogEvent = "Logging";

        private readonly ILicInterfaceImp _interfaceImp;

        private readonly SqlReportWriter _report;

        private string _machineName;

        private string _ipAddress;

        /// <summary>
        /// Previous sample keyed by license ID; it stays null until the first report, which is how
        /// DoWork tells the first run from later ones.
        /// </summary>
        private SortedList<int, VolumeUsage> _usages;

        /// <summary>
        /// Single shared instance created by Start and cleared by Stop; Start does nothing while
        /// one exists.
        /// </summary>
        private static SALicBackgroundDataReport _instance;

        internal static void Start(ILicInterfaceImp interfaceImp)
        {
            if (_instance == null)
            {
                string connectionString;
                TimeSpan interval;
                ReadConfiguration(out connectionString, out interval);
                // Without a connection string no instance is created, so no reporting runs and
                // Stop has nothing to do.
                if (!string.IsNullOrEmpty(connectionString))
                {
                    _instance = new SALicBackgroundDataReport(interfaceImp, interval, connectionString);
                }
            }
        }

        internal static void Stop()
        {
            if (_instance != null)
            {
                // The finally block disposes and clears the instance even if the stop report
                // throws, so a later Start can create a fresh one.
                try
                {
                    _instance.LogUsages(StopEvent);
                }
                finally
                {
                    _instance.Dispose();
                    _instance = null;
                }
            }
        }

        private SALicBackgroundDataReport(ILicInterfaceImp interfaceImp, TimeSpan delayTime, string connectionString)
            : base(delayTime, ThreadPriority.Normal)
        {
            _interfaceImp = interfaceImp;
            _report = new SqlReportWriter(connectionString);
            // Called only after _interfaceImp and _report are assigned, since the work methods
            // read both.
            OnStart();
        }

        private SortedList<int, VolumeUsage> GetUsages()
        {
            string serialNumber = _interfaceImp.GetDisplayAscentSerialNumber();
            SortedList<int, VolumeUsage> usages = new SortedList<int, VolumeUsage>();
            int licCount = _interfaceImp.GetLicenseCount();
            for (int i = 0; i < licCount; i++)
            {
                CLicenseInfoImp usage = _interfaceImp.GetLicenseInfoFromIndex(i);
                // Licenses whose absolute and periodic maximums are both zero or negative are
                // skipped.
                if (usage.AbsoluteVolumeMax > 0 || usage.PeriodicVolumeMax > 0)
                {
                    // Negative counters are clamped to zero before summing, so periodic 40 and
                    // absolute -1 give a CurrentVolume of 40.
                    long m_periodicVolumeCurrent = usage.PeriodicVolumeCurrent > 0 ? usage.PeriodicVolumeCurrent : 0;
                    long m_absoluteVolumeCurrent = usage.AbsoluteVolumeCurrent > 0 ? usage.AbsoluteVolumeCurrent : 0;
                    // Add throws if two licenses report the same ID. Usage starts at 0 and
                    // LogUsages fills it in from the previous sample.
                    usages.Add(
                        usage.ID,
                        new VolumeUsage
                            {
                                ReportDatetime = DateTime.UtcNow,
                                SerialNumber = serialNumber,
                                MachineName = GetMachineName(),
                                IpAddress = GetIpAddress(),
                                LicenseId = usage.ID,
                                LicenseName = usage.Name,
                                Usage = 0,
                                CurrentVolume = m_periodicVolumeCurrent + m_absoluteVolumeCurrent,
                                LogInterval = m_oPollingInterval.Ticks
                            });
                }
            }

            return usages;
        }

        protected override void HandleException(System.Exception exception)
        {
            ErrorLogger.LogException(exception);
        }

        protected override string GetBackgroundThreadName()
        {
            return StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒼᓎᓛᓟᓎᓛᒉᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒉᒭᓊᓝᓊᒻᓎᓙᓘᓛᓝ");
        }

        protected override bool DoWork()
        {
            // With no previous sample this is the first call, which logs a formatted start event
            // carrying the polling interval; later calls log the plain logging event.
            string logEvent = _usages == null
                                  ? string.Format(StringDecoder.Decode("ᓤᒙᓦᒉᒑᓤᒚᓦᒒ"), StartEvent, m_oPollingInterval)
                                  : LogEvent;
            // Storing the new sample makes it the baseline for the next delta.
            _usages = LogUsages(logEvent);
            return false;
        }

        private SortedList<int, VolumeUsage> LogUsages(string logEvent)
        {
            SortedList<int, VolumeUsage> usages = GetUsages();
            if (_usages != null)
            {
                foreach (KeyValuePair<int, VolumeUsage> pair in usages)
                {
                    // Usage is the growth since the last sample: previous 120 and current 150 give
                    // 30. A license absent last time reports its whole current volume, and on the
                    // first report Usage stays 0.
                    pair.Value.Usage = _usages.ContainsKey(pair.Key)
                                           ? pair.Value.CurrentVolume - _usages[pair.Key].CurrentVolume
                                           : pair.Value.CurrentVolume;
                }
            }

            // The report is written before the sample is returned, so if writing throws, DoWork
            // keeps the older baseline.
            _report.WriteReportData(logEvent, usages.Values);
            return usages;
        }

        private static void ReadConfiguration(out string connectionString, out TimeSpan interval)
        {
            connectionString = null;
            interval = LogSettingsSection.DefaultInterval;
            // The config file is looked for in the directory of the executing assembly's code
            // base, not in the process's working directory.
            string executingDirectory = Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath);
            if (executingDirectory != null)
            {
                ExeConfigurationFileMap fileMap = new ExeConfigurationFileMap
                {
                    ExeConfigFilename = Path.Combine(executingDirectory, StringDecoder.Decode("ᒴᒼᒪᒵᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒗᓌᓘᓗᓏᓒᓐ"))
                };
                ErrorLogger.LogMessage(
                    StringDecoder.Decode("ᒮᓡᓎᒬᓘᓗᓏᓒᓐᒯᓒᓕᓎᓗᓊᓖᓎᒦ") + fileMap.ExeConfigFilename,
                    StringDecoder.Decode("ᒬᒣᓅᒵᓒᓌᒵᓘᓐᒗᓝᓡᓝ"));
                Configuration configuration = ConfigurationManager.OpenMappedExeConfiguration(
                    fileMap,
                    ConfigurationUserLevel.None);
                // If the file does not exist, the defaults stand: no connection string and the
                // four-hour interval.
                if (configuration.HasFile)
                {
                    ConnectionStringsSection cstrs = configuration.ConnectionStrings;
                    if (cstrs != null)
                    {
                        ConnectionStringSettings connectionSetting =
                            cstrs.ConnectionStrings[StringDecoder.Decode("ᒻᓎᓙᓘᓛᓝᒭᓊᓝᓊᓋᓊᓜᓎ")];
                        if (connectionSetting != null)
                        {
                            connectionString = connectionSetting.ConnectionString;
                        }
                    }

                    // A section that fails to load or validate is logged, and the interval keeps
                    // its default.
                    try
                    {
                        LogSettingsSection logSettingsSection =
                            (LogSettingsSection)configuration.GetSection(StringDecoder.Decode("ᒵᓘᓐᒼᓎᓝᓝᓒᓗᓐᓜᒼᓎᓌᓝᓒᓘᓗ"));
                        if (logSettingsSection != null)
                        {
                            interval = logSettingsSection.LogTimeSpan;
                            SAEventLogger.WriteToEventLog(
                                string.Format(StringDecoder.Decode("ᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕᒉᒦᒉᓤᒙᓦ"), interval),
                                EventLogEntryType.Information);
                        }
                    }
                    catch (Exception ex)
                    {
                        ErrorLogger.LogException(ex);
                    }
                }
            }

            // The connection string is shown only when it is null or empty; otherwise it is
            // masked.
            ErrorLogger.LogMessage(
                string.Format(
                    StringDecoder.Decode("ᓌᓘᓗᓗᓎᓌᓝᓒᓘᓗᒼᓝᓛᓒᓗᓐᒉᒦᒉᓤᒙᓦᒕᒉᓒᓗᓝᓎᓛᓟᓊᓕᒉᒦᒉᓤᒚᓦ"),
                    string.IsNullOrEmpty(connectionString) ? connectionString : "***",
                    interval),
                StringDecoder.Decode("ᒬᒣᓅᒵᓒᓌᒵᓘᓐᒗᓝᓡᓝ"));
        }

        private string GetMachineName()
        {
            // The name is cached once it is non-empty; if reading it throws, the field stays empty
            // and the next call tries again.
            if (string.IsNullOrEmpty(_machineName))
            {
                try
                {
                    _machineName = Environment.MachineName;
                }
                catch (Exception)
                {
                    // not logging this exception as we're running on invalid IP and should simply skip it for the current log
                }
            }

            return _machineName;
        }

        private string GetIpAddress()
        {
            if (string.IsNullOrEmpty(_ipAddress))
            {
                try
                {
                    IPAddress[] hostAddresses = Dns.GetHostAddresses(Dns.GetHostName());

                    // Select the first IPv4 address from the addresses:
                    IPAddress firstIpv4Address = hostAddresses.FirstOrDefault(i => i.AddressFamily == AddressFamily.InterNetwork);

                    // With no IPv4 address the field becomes an empty string, which IsNullOrEmpty
                    // treats as unset, so the lookup repeats on every call.
                    _ipAddress = firstIpv4Address != null ? firstIpv4Address.ToString() : string.Empty;
                }
                catch (Exception)
                {
                    // not logging this exception as we're running on invalid IP and should simply skip it for the current log
                }
            }

            return _ipAddress;
        }
    }
}
