/*
 * Holds one license's usage sample as written to the report, with value equality over all eleven
 * properties and a checksum over some of them. SqlReportWriter inserts each sample as a row, with
 * all samples of one attempt in a single transaction. It sets Event on each sample before storing
 * the result of CalculateChecksum with the other values, so Event is already in place when the
 * checksum is taken.
 */
namespace Galtarix.Licensing.DataReport
{
    using System.Globalization;

    internal class VolumeUsage
    {
        /// <summary>
        /// Compares all eleven properties, with strings compared by ordinal value and two nulls
        /// counting as equal.
        /// </summary>
        protected bool Equals(VolumeUsage other)
        {
            return this.ReportDatetime.Equals(other.ReportDatetime) && string.Equals(this.SerialNumber, other.SerialNumber) && string.Equals(this.MachineName, other.MachineName) && string.Equals(this.IpAddress, other.IpAddress) && this.LicenseId == other.LicenseId && string.Equals(this.LicenseName, other.LicenseName) && this.Usage == other.Usage && this.CurrentVolume == other.CurrentVolume && string.Equals(this.Event, other.Event) && this.LogInterval == other.LogInterval && this.CheckSum == other.CheckSum;
        }

        public override int GetHashCode()
        {
            // Each step multiplies by 397 and XORs in the next property's hash, with null strings
            // counting as 0, and overflow wraps in the default unchecked context. The same
            // properties are used as in Equals, so equal samples get equal hashes.
            int hashCode = this.ReportDatetime.GetHashCode();
            hashCode = (hashCode * 397) ^ (this.SerialNumber != null ? this.SerialNumber.GetHashCode() : 0);
            hashCode = (hashCode * 397) ^ (this.MachineName != null ? this.MachineName.GetHashCode() : 0);
            hashCode = (hashCode * 397) ^ (this.IpAddress != null ? this.IpAddress.GetHashCode() : 0);
            hashCode = (hashCode * 397) ^ this.LicenseId;
            hashCode = (hashCode * 397) ^ (this.LicenseName != null ? this.LicenseName.GetHashCode() : 0);
            hashCode = (hashCode * 397) ^ this.Usage.GetHashCode();
            hashCode = (hashCode * 397) ^ this.CurrentVolume.GetHashCode();
            hashCode = (hashCode * 397) ^ (this.Event != null ? this.Event.GetHashCode() : 0);
            hashCode = (hashCode * 397) ^ this.LogInterval.GetHashCode();
            hashCode = (hashCode * 397) ^ this.CheckSum.GetHashCode();
            return hashCode;
        }

        internal System.DateTime ReportDatetime { get; set; }

        internal string SerialNumber { get; set; }

        internal string MachineName { get; set; }

        internal string IpAddress { get; set; }

        internal int LicenseId { get; set; }

        internal string LicenseName { get; set; }

        internal long Usage { get; set; }

        internal long CurrentVolume { get; set; }

        internal string Event { get; set; }

        internal long LogInterval { get; set; }

        internal long CheckSum { get; set; }

        internal long CalculateChecksum()
        {
            // Formatting with the invariant culture keeps the checksum independent of the
            // machine's regional settings; SqlReportWriter formats the stored datetime the same
            // way.
            string fReportDatetime = this.ReportDatetime.ToString(CultureInfo.InvariantCulture);

            // Only seven values are passed to the format: datetime, SerialNumber, IpAddress,
            // LicenseId, Usage, Event and LogInterval. A change to MachineName, LicenseName or
            // CurrentVolume leaves the checksum unchanged.
            int calc = ChecksumCalculator.CalculateCRC32(string.Format(StringDecoder.Decode("ᓤᒙᓦᓤᒚᓦᓤᒛᓦᓤᒜᓦᓤᒝᓦᓤᒞᓦᓤᒟᓦ"), fReportDatetime, this.SerialNumber, this.IpAddress, this.LicenseId, this.Usage, this.Event, this.LogInterval), false);

            // The int CRC is widened to long, so a negative CRC stays negative.
            return calc;
        }

        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj))
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // The runtime types must match exactly, so an instance of a derived type never equals
            // a base instance.
            if (obj.GetType() != GetType())
            {
                return false;
            }

            return Equals((VolumeUsage)obj);
        }
    }
}

namespace Galtarix.Licensing
{
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Linq;

    using Galtarix.Licensing.DataReport;

    using Microsoft.Practices.TransientFaultHandling;

    internal class SqlReportWriter
    {
        private readonly string _connectionString;

        internal SqlReportWriter(string connectionString)
        {
            _connectionString = connectionString;
        }

        internal virtual void WriteReportData(string startStopEvent, IEnumerable<VolumeUsage> usages)
        {
            // A null sequence writes nothing; an empty one still opens a connection and commits an
            // empty transaction.
            if (usages != null)
            {
                // The sequence is materialized once, so each retry attempt walks the same sample
                // objects.
                VolumeUsage[] item = usages as VolumeUsage[] ?? usages.ToArray();

                RetryPolicy sqlWriteRetryPolicy = RetryPolicyFactory.GetSqlWriteRetryPolicy();

                // Each retry attempt opens its own connection and transaction, and a failed
                // attempt never reaches Commit, so its rows are not committed.
                sqlWriteRetryPolicy.ExecuteAction(
                    () =>
                        {
                            using (SqlConnection sqlConnection = new SqlConnection(_connectionString))
                            {
                                sqlConnection.Open();
                                SqlTransaction transaction = sqlConnection.BeginTransaction();

                                //// format the datetime and write the log entry for each usage type

                                foreach (VolumeUsage usage in item)
                                {
                                    string fReportDatetime = usage.ReportDatetime.ToString(CultureInfo.InvariantCulture);
                                    // Event is set before the checksum is computed below, because
                                    // the checksum includes it.
                                    usage.Event = startStopEvent;

                                    using (SqlCommand command = sqlConnection.CreateCommand())
                                    {
                                        try
                                        {
                                            command.Transaction = transaction;

                                            command.CommandText = StringDecoder.Decode("ᒲᒷᒼᒮᒻᒽᒉᒲᒷᒽᒸᒉᒾᓜᓊᓐᓎᓜᒑᒭᓊᓝᓎᒽᓒᓖᓎᒕᒼᓎᓛᓒᓊᓕᒷᓞᓖᓋᓎᓛᒕᒶᓊᓌᓑᓒᓗᓎᒷᓊᓖᓎᒕᒲᒹᒪᓍᓍᓛᓎᓜᓜᒕᒵᓒᓌᓎᓗᓜᓎᒲᓍᒕᒵᓒᓌᓎᓗᓜᓎᒷᓊᓖᓎᒕᒾᓜᓊᓐᓎᒕᒬᓞᓛᓛᓎᓗᓝᒿᓘᓕᓞᓖᓎᒕᒮᓟᓎᓗᓝᒕᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕᒕᒬᓑᓎᓌᓔᒼᓞᓖᒒᒉᒿᒪᒵᒾᒮᒼᒑᒩᓍᓝᒕᒉᒩᒼᓎᓛᓒᓊᓕᒷᓞᓖᓋᓎᓛᒕᒉᒩᒶᓊᓌᓑᓒᓗᓎᒷᓊᓖᓎᒕᒉᒩᒲᓙᒪᓍᓍᓛᓎᓜᓜᒕᒉᒩᒵᓒᓌᓎᓗᓜᓎᒲᓍᒕᒉᒩᒵᓒᓌᓎᓗᓜᓎᒷᓊᓖᓎᒕᒉᒩᒾᓜᓊᓐᓎᒕᒉᒩᒬᓞᓛᓛᓎᓗᓝᒿᓘᓕᓞᓖᓎᒕᒉᒩᒮᓟᓎᓗᓝᒕᒉᒩᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕᒕᒉᒩᒬᓑᓎᓌᓔᓜᓞᓖᒒ");
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓍᓝ"), fReportDatetime);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒼᓎᓛᓒᓊᓕᒷᓞᓖᓋᓎᓛ"), usage.SerialNumber);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒶᓊᓌᓑᓒᓗᓎᒷᓊᓖᓎ"), usage.MachineName);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒲᓙᒪᓍᓍᓛᓎᓜᓜ"), usage.IpAddress);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), usage.LicenseId);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒵᓒᓌᓎᓗᓜᓎᒷᓊᓖᓎ"), usage.LicenseName);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒾᓜᓊᓐᓎ"), usage.Usage);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒬᓞᓛᓛᓎᓗᓝᒿᓘᓕᓞᓖᓎ"), usage.CurrentVolume);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒮᓟᓎᓗᓝ"), usage.Event);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕ"), usage.LogInterval);
                                            command.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒬᓑᓎᓌᓔᓜᓞᓖ"), usage.CalculateChecksum());
                                            command.ExecuteNonQuery();
                                        }
                                        finally
                                        {
                                            if (command != null)
                                            {
                                                command.Dispose();
                                            }
                                        }
                                    }
                                }

                                // Commit runs only after every row has been inserted, so one
                                // call's samples are committed together or not by this attempt at
                                // all.
                                transaction.Commit();
                            }
                        });
            }
        }
    }
}
