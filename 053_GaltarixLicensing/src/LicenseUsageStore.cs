/*
 * Reads and updates per-activation license usage rows in a SQL database through stored procedures
 * run on retrying connections. The read path (GetLicenseUsage, then ReadLicenseUsage) and the use
 * paths (UseSharedStation, UseSharedStationOnPremise, UseVolume) each build parameters and pass
 * candidate detail lines as table-valued DataTables from GetTableTypeDataTable. Each turns the
 * returned rows into a LicenseUsageDetailCollection through ReadUsageDetails, which derives each
 * line's maximum from the activation's volume licenses. UseVolume runs inside an ExactlyOnceScope
 * and checks an optional extra result set in HandleMoreResults. ExecuteUsageUpdates reads usage
 * and then rewrites each volume line through a command supplied by the caller, while the static
 * ForceReadFromDatabaseParameter is cleared before each database call and set once result rows are
 * read.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using Galtarix.Licensing.Activation;
using Galtarix.Licensing.Activation.LicenseTypes;
using Galtarix.Licensing.SharedData;
using Microsoft.Practices.EnterpriseLibrary.WindowsAzure.TransientFaultHandling;
using Microsoft.Practices.EnterpriseLibrary.WindowsAzure.TransientFaultHandling.SqlAzure;
using Microsoft.Practices.TransientFaultHandling;

namespace Galtarix.Licensing
{
	/// <summary>
	/// Handles reading/works with LicenseUsage from the Database
	/// </summary>
	internal partial class LicenseUsageStore
	{
		/// <summary>
		/// Each database method opens and disposes its own connection from this string, so no
		/// connection is held between calls.
		/// </summary>
		private readonly string _connectionString;	//licensing db connection string

		public LicenseUsageStore(string connectionString)
		{
			_connectionString = connectionString;
		}

		/// <summary>
		/// Static, so one value is shared by every instance; it is cleared at the start of each
		/// database call and set to true by ReadUsageDetails, while the protected setter lets
		/// derived classes change it too.
		/// </summary>
		public static bool ForceReadFromDatabaseParameter { get; protected set; }

		/// <summary>
		/// ReadLicenseUsage from Db
		/// </summary>
		/// <param name="activation">A <see cref="LicenseActivationManager"/> object that contains useful activation data.</param>
		/// <returns>Returns a LicenseUsageDetailCollection that contains LicenseUsageDetail objects, or an empty one if the activation has no serial number.</returns>
		public LicenseUsageDetailCollection GetLicenseUsage(LicenseActivationManager activation)
		{
			// A null or empty serial number short-circuits before any connection is opened, so the
			// caller gets an empty collection rather than an error.
			if(string.IsNullOrEmpty(activation.SerialNumber))
			{
				return new LicenseUsageDetailCollection();
			}
		    // Only the VolumeLicense entries are passed on, since they alone supply the limits
		    // ReadUsageDetails uses; the server date/time drives the periodic period start and
		    // expiration.
		    return ReadLicenseUsage(activation.SystemActivationId, activation.Licenses.OfType<VolumeLicense>(),
		                            activation.DbServerDateTime);
		}

        /// <summary>
        /// ReadLicenseUsage from Db
        /// </summary>
        /// <param name="systemActivationId">An <see cref="Guid"/> object that contains useful activation data.</param>
        /// <param name="volumes">Volume licenses</param>
        /// <param name="dbServerDateTime">Current date/time</param>
        /// <returns>Returns a LicenseUsageDetailCollection that contains LicenseUsageDetail objects</returns>
        public virtual LicenseUsageDetailCollection ReadLicenseUsage(Guid systemActivationId, IEnumerable<VolumeLicense> volumes, DateTime dbServerDateTime)
		{
		    ForceReadFromDatabaseParameter = false;

			// The same retry policy factory is called twice, giving the connection-open retries
			// and the command retries their own policy objects.
			using (ReliableSqlConnection activationDbConnection =
				new ReliableSqlConnection(_connectionString, RetryConfiguration.GetRetryPolicy(), RetryConfiguration.GetRetryPolicy()))
			{
				activationDbConnection.Open();
				using(SqlCommand cmd = activationDbConnection.CreateCommand())
				{
					// Stored procedure whose only input is the system activation id; it returns
					// the usage rows for that activation.
					cmd.CommandText       = StringDecoder.Decode("ᓍᓋᓘᒗᓕᓒᓌᒻᓎᓊᓍᒵᓒᓌᒾᓜᓊᓐᓎ");
					cmd.CommandType       = CommandType.StoredProcedure;
					cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒼᓢᓜᓝᓎᓖᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"), systemActivationId));

					// The wrapper supplies the typed by-name getters ReadUsageDetails relies on,
					// and disposing it closes the reader before the command and connection are
					// disposed.
					using (var reader = new DataReaderWrapper(activationDbConnection.ExecuteCommand<IDataReader>(cmd)))
					{
                        // Passing false means a stored count above the computed maximum is still
                        // returned instead of throwing, so a plain read never fails on over-used
                        // lines.
                        var licUsage = ReadUsageDetails(reader, volumes.ToArray(), dbServerDateTime, false);
					    return licUsage;
					}
				}
			}
		}

		/// <summary>
		/// Uses a shared station that is shared by multiple activations
		/// </summary>
		/// <param name="activation">A <see cref="LicenseActivationManager"/> object representing the license file.  This is passed with use data with details.</param>
		/// <param name="licenseId">The license ID in the license file.  This identifies which station license is being used</param>
		/// <param name="usageCount">The incremental value of usage</param>
		/// <param name="deploymentType">Server node/on-prermise type("Unknown","Virtual","RdsVdi","Blade")</param>
		/// <param name="previousUsageDetails">
		/// The usage details passed to the stored procedure; replaced by the ones it returns.
		/// </param>
		/// <param name="newTotalUsageCount">A reference for the new Total Usage Count</param>
		/// <param name="rowVersion">Not used.</param>
		/// <returns>Returns the entire usage list details after use.</returns>
		public virtual LicenseUsageDetailCollection UseSharedStationOnPremise(LicenseActivationManager activation, int licenseId, long usageCount, string deploymentType, ref List<PreviousUsageDetail> previousUsageDetails, out long newTotalUsageCount, ref Guid rowVersion)
		{
			// Candidate lines are built from every station license in the activation together with
			// the chosen license id, and are sent to the procedure as a table-valued parameter.
			IList<StationLicense> stations          = activation.Licenses.OfType<StationLicense>().ToList();
		    LicenseUsageDetailCollection possibleDetailLines = LicenseUsageDetailData.GetPossibleDetailLines(activation.SystemActivationId, licenseId, stations);
			ForceReadFromDatabaseParameter = false;

			using (ReliableSqlConnection activationDbConnection =
				new ReliableSqlConnection(_connectionString, RetryConfiguration.GetRetryPolicy(), RetryConfiguration.GetRetryPolicy()))
			{
				activationDbConnection.Open();
				using(SqlCommand cmd = activationDbConnection.CreateCommand())
				{
					cmd.CommandText = StringDecoder.Decode("ᓍᓋᓘᒗᓕᓒᓌᒾᓙᓍᓊᓝᓎᒾᓜᓊᓐᓎᒭᓎᓝᓊᓒᓕᒼᓝᓊᓝᓒᓘᓗᒸᓗᒹᓛᓎᓖ");
					cmd.CommandType = CommandType.StoredProcedure;
					// AddWithValue lets SqlClient infer each SQL type from the .NET value, which
					// is why the ids, counts and deployment type string go in unconverted.
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒼᓢᓜᓝᓎᓖᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"), activation.SystemActivationId);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"), activation.LicenseFile.ActivationId);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), licenseId);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝ"), usageCount);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒭᓎᓙᓕᓘᓢᓖᓎᓗᓝᒽᓢᓙᓎ"), deploymentType);
			        // Output parameter for the new total, declared as bigint so the value can be
			        // cast straight to long after execution.
			        var newTotalUsageCountParam = 
						cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᒩᓙᒷᓎᓠᒽᓘᓝᓊᓕᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝ"), SqlDbType.BigInt) {  Direction = ParameterDirection.Output});
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒹᓘᓜᓜᓒᓋᓕᓎᒵᓒᓗᓎᓜ"), GetTableTypeDataTable(possibleDetailLines));
					// A null previousUsageDetails still yields an empty table with the expected
					// columns, because the PreviousUsageDetail overload skips rows but always adds
					// columns.
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒹᓛᓎᓟᓒᓘᓞᓜᒾᓜᓊᓐᓎᒭᓎᓝᓊᓒᓕ"), GetTableTypeDataTable(previousUsageDetails));
					LicenseUsageDetailCollection licenseUsageDetailCollection;

					try
					{
						using (DataReaderWrapper reader = new DataReaderWrapper(activationDbConnection.ExecuteCommand<IDataReader>(cmd)))
						{
							// The first result set holds the previous usage rows; they replace the
							// caller's list through the ref parameter.
							previousUsageDetails = ReadPreviousUsageDetails(reader);
							VolumeLicense[] volumes = activation.Licenses.OfType<VolumeLicense>().ToArray();
							// Advances to the second result set, which carries the usage detail
							// lines; the return value is not checked.
							reader.NextResult();
							// Passing true makes any line whose stored count exceeds its computed
							// maximum throw, which lands in the catch below.
							licenseUsageDetailCollection = ReadUsageDetails(reader, volumes, activation.DbServerDateTime, true);
						}
						// SqlClient fills output parameters only after the reader is closed, so
						// the total is read after the using block has disposed the wrapper.
						newTotalUsageCount = (long)newTotalUsageCountParam.Value;
						return licenseUsageDetailCollection;
					}
					catch (Exception sysException)
					{
						// The exception is passed to HandleException with the license id and
						// activation, then rethrown with the original stack trace.
						HandleException(sysException, licenseId, activation);
						throw;
					}
				}
			}
		}

		/// <summary>
		/// Uses a shared station that is shared by multiple activations
		/// </summary>
		/// <param name="activation">A <see cref="LicenseActivationManager"/> object representing the license file.  This is passed with use data with details.</param>
		/// <param name="licenseId">The license ID in the license file.  This identifies which station license is being used</param>
		/// <param name="usageCount">The incremental value of usage</param>
		/// <param name="reserveLicense">A Station License if this is a reserve station. Otherwise null.</param>
		/// <param name="reserveUsageCount">The incremental value of usage of the reserve station</param>
		/// <returns>Returns the entire usage list details after use.</returns>
		public virtual LicenseUsageDetailCollection UseSharedStation(LicenseActivationManager activation, int licenseId, long usageCount, StationLicense reserveLicense, long reserveUsageCount)
		{
			IList<StationLicense> stations          = activation.Licenses.OfType<StationLicense>().ToList();
			LicenseUsageDetailCollection possibleDetailLines = LicenseUsageDetailData.GetPossibleDetailLines(activation.SystemActivationId, licenseId, stations);
			ForceReadFromDatabaseParameter = false;

			using (ReliableSqlConnection activationDbConnection =
				new ReliableSqlConnection(_connectionString, RetryConfiguration.GetRetryPolicy(), RetryConfiguration.GetRetryPolicy()))
			{
				activationDbConnection.Open();
				using(SqlCommand cmd = activationDbConnection.CreateCommand())
				{
					cmd.CommandText = StringDecoder.Decode("ᓍᓋᓘᒗᓕᓒᓌᒾᓙᓍᓊᓝᓎᒾᓜᓊᓐᓎᒭᓎᓝᓊᓒᓕᒼᓝᓊᓝᓒᓘᓗ");
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒼᓢᓜᓝᓎᓖᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"), activation.SystemActivationId);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"), activation.LicenseFile.ActivationId);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), licenseId);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝ"), usageCount);
					// Without a reserve license, its id, reserve days and yearly occurrences are
					// sent as 0, while reserveUsageCount is still sent as given.
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒻᓎᓜᓎᓛᓟᓎᒲᓍ"), reserveLicense == null ? 0 : reserveLicense.LicenseID);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒻᓎᓜᓎᓛᓟᓎᒾᓜᓊᓐᓎ"), reserveUsageCount);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒻᓎᓜᓎᓛᓟᓎᒭᓊᓢᓜ"), reserveLicense == null ? 0 : reserveLicense.ReserveDays);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒻᓎᓜᓎᓛᓟᓎᒸᓌᓌᓞᓛᓛᓎᓗᓌᓎᓜᒹᓎᓛᓂᓎᓊᓛ"), reserveLicense == null ? 0 : reserveLicense.ReserveOccurrencesPerYear);
					cmd.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓙᒹᓘᓜᓜᓒᓋᓕᓎᒵᓒᓗᓎᓜ"), GetTableTypeDataTable(possibleDetailLines));

					try
					{
						using(DataReaderWrapper rdr = new DataReaderWrapper(activationDbConnection.ExecuteCommand<IDataReader>(cmd)))
						{
							// The first result set is skipped unread; only the second set, the
							// usage detail lines, is turned into the returned collection.
							rdr.NextResult();
                            VolumeLicense[] volumes = activation.Licenses.OfType<VolumeLicense>().ToArray();
                            LicenseUsageDetailCollection licenseUsageDetailCollection = ReadUsageDetails(rdr, volumes, activation.DbServerDateTime, true);
							return licenseUsageDetailCollection;
						}
					}
					catch (Exception sysException)
					{
						HandleException(sysException, licenseId, activation);
						throw;
					}
				}
			}
		}

		/// <summary>
        /// Call to use a volume license and it's rollover, if any.
		/// </summary>
        /// <param name="activation">The activation</param>
		/// <param name="existingUse">Existing record of license use for this activation</param>
        /// <param name="licenseType">This activations VolumeLicense, if any</param>
        /// <param name="rolloverType">This activations rollover VolumeLicense, if any</param>
		/// <param name="usageIncrement">The increment of usage being added to the usage counter</param>
		/// <returns>Returns the license usage after use</returns>
        public virtual LicenseUsageDetailCollection UseVolume(LicenseActivationManager activation, LicenseUsageDetailCollection existingUse, VolumeLicense licenseType, VolumeLicense rolloverType, long usageIncrement)
		{
			// Volume licenses taken once here serve every later read, limit check and fallback in
			// this method.
			VolumeLicense[] volumes         = activation.Licenses.OfType<VolumeLicense>().ToArray();

            // Get the possible detail lines
            LicenseUsageDetailCollection licenseUsageDetails = null;
            // Casting to object forces a reference null check, bypassing any equality operator
            // VolumeLicense might overload.
            if ((object) licenseType != null)
		        licenseUsageDetails = LicenseUsageDetailData.GetPossibleDetailLines(activation.SystemActivationId, activation.SystemActivationId, licenseType);

            if ((object)rolloverType != null)
            {
                // Rollover lines are appended after the primary lines, so the primary lines come
                // first in the table and get the lower running index in its first column.
                LicenseUsageDetailCollection rolloverLines = LicenseUsageDetailData.GetPossibleDetailLines(activation.SystemActivationId, activation.SystemActivationId, rolloverType);
                if (licenseUsageDetails == null)
                    licenseUsageDetails = rolloverLines;
                else
                    licenseUsageDetails.AddRange(rolloverLines);
            }

            // Keep only the lines whose existing use is below their maximum.
            if (licenseUsageDetails != null && existingUse != null)
            {
                // Keeps a candidate line when it has no existing record or its existing count is
                // still under MaxUsage; for example, with MaxUsage 100 an existing count of 99
                // keeps the line and 100 drops it. SingleOrDefault throws if existingUse holds two
                // entries with the same key.
                var existingUseCounts = from possibleLine in licenseUsageDetails
                                        let existing = existingUse.SingleOrDefault(p => p.Key == possibleLine.Key)
                                        where existing == null || existing.UsageCount < possibleLine.MaxUsage
                                        select possibleLine;
                licenseUsageDetails = new LicenseUsageDetailCollection();
                licenseUsageDetails.AddRange(existingUseCounts.ToList());
            }

            // If there is nothing to use, just read the current usage.
            if (licenseUsageDetails == null || !licenseUsageDetails.Any() || usageIncrement <= 0)
			    return ReadLicenseUsage(activation.SystemActivationId, volumes, activation.DbServerDateTime);

            // Put the license usage details in a datatable, which is used by a table-value parameter in the SQL stored procedure
            DataTable licenseUsageDetailsTable = GetTableTypeDataTable(licenseUsageDetails);

			ForceReadFromDatabaseParameter = false;

            // Call the stored proc.
			using (ExactlyOnceScope scope = SqlConnectionPool.AcquireConnection())
			{
				RetryPolicy retry                      = RetryConfiguration.GetRetryPolicy();
				// The base error detection is wrapped so retry decisions also consult the scope,
				// while the base retry strategy (intervals and counts) is kept; both connection
				// and command retries use it.
				var errDetect                          = new ExactlyOnceErrorDetection(retry.ErrorDetectionStrategy, scope);
				RetryPolicy retryExactlyOnce           = new RetryPolicy(errDetect, retry.RetryStrategy);
				using (ReliableSqlConnection activationDbConnection = new ReliableSqlConnection(_connectionString, retryExactlyOnce, retryExactlyOnce))
				{
					activationDbConnection.Open();

					try
					{
						using (SqlCommand cmd = activationDbConnection.CreateCommand())
						{
							cmd.CommandText = StringDecoder.Decode("ᓍᓋᓘᒗᓕᓒᓌᒾᓙᓍᓊᓝᓎᒾᓜᓊᓐᓎᒭᓎᓝᓊᓒᓕᒲᓗᓌᓛᓎᓖᓎᓗᓝ");
							cmd.CommandType = CommandType.StoredProcedure;
							cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒼᓢᓜᓝᓎᓖᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"), activation.SystemActivationId));
							// The activation id goes in as an upper-case string rather than as a
							// Guid.
							cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"), activation.LicenseFile.ActivationId.ToString().ToUpper()));
							cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒹᓘᓜᓜᓒᓋᓕᓎᒵᓒᓗᓎᓜ"), licenseUsageDetailsTable));
							cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒾᓜᓊᓐᓎᒲᓗᓌᓛᓎᓖᓎᓗᓝ"), usageIncrement));
							cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒲᓍ"), scope.OperationId));
							cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒼᓢᓜᓝᓎᓖᒲᓍ"), scope.ServerId));
							cmd.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒻᓎᓝᓞᓛᓗᒸᓞᓝᓙᓞᓝ"), false));

							using (DataReaderWrapper rdr = new DataReaderWrapper(activationDbConnection.ExecuteCommand<IDataReader>(cmd)))
							{
								// Set before the rows are read, which ReadUsageDetails also does
								// on entry.
								ForceReadFromDatabaseParameter = true;
								LicenseUsageDetailCollection items = ReadUsageDetails(rdr, volumes, activation.DbServerDateTime, true);
								// Any extra result set is checked against the increment and the
								// license limits; a mismatch throws into the catch below before
								// the scope is marked successful.
								HandleMoreResults(rdr, activation.DbServerDateTime, volumes, usageIncrement);
								// The reader is closed and the scope marked successful only after
								// every result set has passed validation.
								rdr.Close();
								scope.SetSucceeded(true);
								return items;
							}
						}
					}
					catch (Exception sysException)
					{
	                    // At least one of the two licenses is non-null here, since the candidate
	                    // lines came from them, so the id reported is the primary license's when
	                    // present and the rollover's otherwise.
	                    HandleException(sysException, licenseType != null ? licenseType.LicenseID : rolloverType.LicenseID, activation);
						// When the error detection says the database should be called despite the
						// failure, the scope is marked successful, the exception is dropped and a
						// fresh read is returned; otherwise the scope is marked failed and the
						// exception rethrown.
						scope.SetSucceeded(errDetect.CallDatabaseDespite);
						if (!errDetect.CallDatabaseDespite) throw;
						return ReadLicenseUsage(activation.SystemActivationId, volumes, activation.DbServerDateTime);
					}
	            }
			}
		}

		/// <summary>
		/// Validates the optional result set after the usage lines, with one row per touched line
		/// holding old and new counts and periods; it returns nothing and only signals problems by
		/// throwing.
		/// </summary>
		private void HandleMoreResults(DataReaderWrapper rdr, DateTime serverDateTime, VolumeLicense[] volumes, long usageIncrement)
		{
			// Calls that return no further result set need no check.
			if(!rdr.NextResult())
			{   // Not all calls have more results.
				return;
			}

			// Running total of usage added across rows, compared with the requested increment to
			// detect rows where usage should have gone but did not.
			long accumulated                          = 0;
			while (rdr.Read())
			{
				int licenseId                         = rdr.GetInt32ByName(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒲᓍ"));
				VolumeType volumeType                 = rdr.GetVolumeType(StringDecoder.Decode("ᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎ"));
				DateTime? expirationDate              = rdr.GetNullableDateTime(StringDecoder.Decode("ᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎ"));
				string periodTime                     = rdr.GetStringOrNull(StringDecoder.Decode("ᒪᓌᓝᓒᓘᓗᒽᓢᓙᓎ"));
				long maxUsage                         = rdr.GetInt64ByName(StringDecoder.Decode("ᒶᓊᓡᒾᓜᓊᓐᓎ"));
				long? storedPreviousUsage             = rdr.GetNullableInt64(StringDecoder.Decode("ᒸᓕᓍᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝ"));
				// A missing old count is treated as 0, so a newly created line counts its whole
				// new usage as added.
				long previousUsage                    = storedPreviousUsage ?? 0;
				long currentUsage                     = rdr.GetInt64ByName(StringDecoder.Decode("ᒷᓎᓠᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝ"));
				DateTime? previousPeriodStart         = rdr.GetNullableDateTime(StringDecoder.Decode("ᒸᓕᓍᒹᓎᓛᓒᓘᓍ"));
				DateTime? periodStart                 = rdr.GetNullableDateTime(StringDecoder.Decode("ᒷᓎᓠᒹᓎᓛᓒᓘᓍ"));
				long sensePreviousUsage;
				// Two nulls also compare equal here. With an old count of 40 and a new one of 55
				// in the same period, 15 was added; a new count of 30 gives -10 and throws.
				if (previousPeriodStart == periodStart)
				{
					sensePreviousUsage = currentUsage - previousUsage;
					if (sensePreviousUsage < 0)
					{
						throw new ApplicationException(string.Format(StringDecoder.Decode("ᒭᓒᓏᓏᓎᓛᓎᓗᓌᓎᒉᓒᓗᒉᓘᓕᓍᒉᓊᓗᓍᒉᓗᓎᓠᒉᓞᓜᓎᒉᓒᓜᒉᓗᓎᓐᓊᓝᓒᓟᓎᒗᒉᓤᒙᓦᒉᒖᒉᓤᒚᓦᒉᒦᒉᓤᒛᓦ"), currentUsage, previousPeriodStart, sensePreviousUsage));
					}
				}
				else
				{
					// The period changed, so all of the current usage is new.
					sensePreviousUsage = currentUsage;
				}
				accumulated += sensePreviousUsage;
				// A row is rejected if it is unchanged yet still under its maximum, or if it
				// stayed under its maximum while the total added so far is below the increment.
				// With an increment of 10, a row going 95 to 100 at max 100 passes (it filled up),
				// and a next row going 0 to 5 at max 50 passes because the total reaches 10.
				bool unchangedBelowMax = currentUsage == previousUsage && previousPeriodStart == periodStart && currentUsage < maxUsage;
				if (unchangedBelowMax || (sensePreviousUsage + previousUsage < maxUsage && accumulated < usageIncrement))
					throw new ApplicationException(string.Format(StringDecoder.Decode("ᒼᓑᓘᓞᓕᓍᒉᓑᓊᓟᓎᒉᓞᓜᓎᓍᒉᓟᓘᓕᓞᓖᓎᒗᒉᓤᒙᓦᒉᒸᓕᓍᒣᒉᓤᒚᒣᓢᓢᓢᓢᒶᒶᓍᓍᓦᒉᓤᒛᓦᒉᒷᓎᓠᒣᒉᓤᒜᒣᓢᓢᓢᓢᒶᒶᓍᓍᓦᒉᓤᒝᓦ"), periodTime, previousPeriodStart, previousUsage, periodStart, currentUsage));

				// Each row's license must be one of the activation's volumes; otherwise an
				// ArgumentOutOfRangeException names the unknown id.
				VolumeLicense license = volumes.FirstOrDefault(v => v.LicenseID == licenseId);

				if (license == null)
				{
					throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᓕᓒᓌᓎᓗᓜᓎᒲᓍ"), licenseId, StringDecoder.Decode("ᒯᓘᓞᓗᓍᒉᓞᓜᓊᓐᓎᒉᓏᓘᓛᒉᓊᒉᓕᓒᓌᓎᓗᓜᓎᒉᓗᓘᓝᒉᓒᓗᒉᓝᓑᓎᒉᓊᓌᓝᓒᓟᓊᓝᓒᓘᓗᒉᓌᓘᓍᓎᒗ"));
				}

				// Absolute and Expiring rows must have no period starts, and their maximum must
				// match the license. Periodic and Expiring rows need an expiration date, which
				// Absolute rows must not have. A Periodic row's new period start must equal the
				// license's period start at the server time, and any other volume type throws.
				switch (volumeType)
				{
					case VolumeType.Absolute:
						if (expirationDate.HasValue)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎ"), expirationDate, StringDecoder.Decode("ᒪᓋᓜᓘᓕᓞᓝᓎᒉᓟᓘᓕᓞᓖᓎᒉᓜᓑᓘᓞᓕᓍᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓊᓗᒉᓎᓡᓙᓒᓛᓊᓝᓒᓘᓗᒉᓍᓊᓝᓎᒗ"));
						}
						if (maxUsage != license.AbsoluteVolumeMax)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒶᓊᓡᒾᓜᓊᓐᓎ"), maxUsage, string.Format(StringDecoder.Decode("ᒪᓋᓜᓘᓕᓞᓝᓎᒉᓟᓘᓕᓞᓖᓎᒉᓖᓊᓡᒉᓜᓑᓘᓞᓕᓍᒉᓋᓎᒉᓤᒙᓦ"), license.AbsoluteVolumeMax));
						}
						if (previousPeriodStart.HasValue)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒸᓕᓍᒹᓎᓛᓒᓘᓍ"), previousPeriodStart, StringDecoder.Decode("ᒪᓋᓜᓘᓕᓞᓝᓎᒉᓟᓘᓕᓞᓖᓎᒉᓜᓑᓘᓞᓕᓍᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓊᓗᒉᒸᓕᓍᒹᓎᓛᓒᓘᓍᒗ"));
						}
						if (periodStart.HasValue)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒷᓎᓠᒹᓎᓛᓒᓘᓍ"), periodStart, StringDecoder.Decode("ᒪᓋᓜᓘᓕᓞᓝᓎᒉᓟᓘᓕᓞᓖᓎᒉᓜᓑᓘᓞᓕᓍᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓊᒉᒷᓎᓠᒹᓎᓛᓒᓘᓍᒗ"));
						}
						break;
					case VolumeType.Periodic:
						if (!expirationDate.HasValue)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎ"), expirationDate, StringDecoder.Decode("ᒹᓎᓛᓒᓘᓍᓒᓌᒉᓟᓘᓕᓞᓖᓎᒉᓜᓑᓘᓞᓕᓍᒉᓑᓊᓟᓎᒉᓊᓗᒉᓎᓡᓙᓒᓛᓊᓝᓒᓘᓗᒉᓍᓊᓝᓎᒗ"));
						}
						if (maxUsage != license.PeriodicVolumeMax)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒶᓊᓡᒾᓜᓊᓐᓎ"), maxUsage, string.Format(StringDecoder.Decode("ᒹᓎᓛᓒᓘᓍᓒᓌᒉᓟᓘᓕᓞᓖᓎᒉᓖᓊᓡᒉᓜᓑᓘᓞᓕᓍᒉᓋᓎᒉᓤᒙᓦ"), license.PeriodicVolumeMax));
						}
						if (!periodStart.HasValue || periodStart.Value != license.PeriodStart(serverDateTime))
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒷᓎᓠᒹᓎᓛᓒᓘᓍ"), periodStart, string.Format(StringDecoder.Decode("ᒹᓎᓛᓒᓘᓍᓒᓌᒉᓟᓘᓕᓞᓖᓎᒉᓜᓑᓘᓞᓕᓍᒉᓑᓊᓟᓎᒉᒷᓎᓠᒹᓎᓛᓒᓘᓍᒉᒦᒉᓤᒙᓦᒗ"), license.PeriodStart(serverDateTime)));
						}
						break;
					case VolumeType.Expiring:
						if (!expirationDate.HasValue)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎ"), expirationDate, StringDecoder.Decode("ᒮᓡᓙᓒᓛᓒᓗᓐᒉᓟᓘᓕᓞᓖᓎᒉᓖᓞᓜᓝᒉᓑᓊᓟᓎᒉᓊᓗᒉᓎᓡᓙᓒᓛᓊᓝᓒᓘᓗᒉᓍᓊᓝᓎᒗ"));
						}
						// The expected maximum is the amount the license maps to this row's
						// expiration date.
						var expected = license.ExpirableVolumes[expirationDate.Value];
						if (maxUsage != expected)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒶᓊᓡᒾᓜᓊᓐᓎ"), maxUsage, string.Format(StringDecoder.Decode("ᒪᓋᓜᓘᓕᓞᓝᓎᒉᓟᓘᓕᓞᓖᓎᒉᓖᓊᓡᒉᓜᓑᓘᓞᓕᓍᒉᓋᓎᒉᓤᒙᓦ"), expected));
						}
						if (previousPeriodStart.HasValue)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒸᓕᓍᒹᓎᓛᓒᓘᓍ"), previousPeriodStart, StringDecoder.Decode("ᒮᓡᓙᓒᓛᓒᓗᓐᒉᓟᓘᓕᓞᓖᓎᒉᓜᓑᓘᓞᓕᓍᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓊᓗᒉᒸᓕᓍᒹᓎᓛᓒᓘᓍᒗ"));
						}
						if (periodStart.HasValue)
						{
							throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒷᓎᓠᒹᓎᓛᓒᓘᓍ"), periodStart, StringDecoder.Decode("ᒮᓡᓙᓒᓛᓒᓗᓐᒉᓟᓘᓕᓞᓖᓎᒉᓜᓑᓘᓞᓕᓍᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓊᒉᒷᓎᓠᒹᓎᓛᓒᓘᓍᒗ"));
						}
						break;
					default:
						throw new ArgumentOutOfRangeException(StringDecoder.Decode("ᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎ"), volumeType, "");
				}
			}
		}

		/// <summary>
		/// Table-valued parameters are matched to the SQL table type by column position, so these
		/// six columns must stay in this order and with these types.
		/// </summary>
		private static DataTable GetTableTypeDataTable(IEnumerable<LicenseUsageDetailData> usageDetailLines)
		{
			DataTable resultTable                   = new DataTable();
			resultTable.Columns.Add(StringDecoder.Decode("ᒸᓛᓍᓎᓛᒷᓞᓖ"), typeof(int));
			resultTable.Columns.Add(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), typeof(int));
			resultTable.Columns.Add(StringDecoder.Decode("ᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎ"), typeof(int));
			resultTable.Columns.Add(StringDecoder.Decode("ᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎ"), typeof(DateTime));
			resultTable.Columns.Add(StringDecoder.Decode("ᒶᓊᓡᒾᓜᓊᓐᓎ"), typeof(Int64));
			resultTable.Columns.Add(StringDecoder.Decode("ᒹᓎᓛᓒᓘᓍᒽᓒᓖᓎ"), typeof(int));

            // The first column gets a running index 0, 1, 2 in enumeration order, which keeps the
            // caller's line order visible to the procedure.
            int ndx = 0;
            foreach (LicenseUsageDetailData detail in usageDetailLines)
            {
                DataRow row = resultTable.NewRow();

                row[StringDecoder.Decode("ᒸᓛᓍᓎᓛᒷᓞᓖ")] = ndx++;
                row[StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒲᓍ")] = detail.LicenseId;
                row[StringDecoder.Decode("ᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎ")] = detail.VolumeType;
                // A missing expiration date is stored as DBNull, because a DataRow cannot hold a
                // null DateTime.
                row[StringDecoder.Decode("ᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎ")] = detail.ExpirationDate.HasValue? (object) detail.ExpirationDate.Value : System.DBNull.Value;
                row[StringDecoder.Decode("ᒶᓊᓡᒾᓜᓊᓐᓎ")] = detail.MaxUsage;
                row[StringDecoder.Decode("ᒹᓎᓛᓒᓘᓍᒽᓒᓖᓎ")] = detail.PeriodTime;

                resultTable.Rows.Add(row);
            }
            return resultTable;
        }

		/// <summary>
		/// Builds the four-column table for previous usage; a null list yields an empty table that
		/// still has its columns, so the parameter keeps a valid schema.
		/// </summary>
		private static DataTable GetTableTypeDataTable(IEnumerable<PreviousUsageDetail> previousUsageDetails)
		{
			DataTable resultTable                   = new DataTable();
			resultTable.Columns.Add(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), typeof(int));
			resultTable.Columns.Add(StringDecoder.Decode("ᒾᓜᓊᓐᓎ"), typeof(Int64));
			resultTable.Columns.Add(StringDecoder.Decode("ᒻᓎᓚᓞᓎᓜᓝᓎᓍᒾᓜᓊᓐᓎ"), typeof(Int64));
			resultTable.Columns.Add(StringDecoder.Decode("ᒻᓘᓠᒿᓎᓛᓜᓒᓘᓗ"), typeof(Guid));

			if (previousUsageDetails != null)
			{
				foreach (PreviousUsageDetail detail in previousUsageDetails)
				{
					DataRow row = resultTable.NewRow();

					row[StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒲᓍ")] = detail.LicenseId;
					row[StringDecoder.Decode("ᒾᓜᓊᓐᓎ")] = detail.UsageCount;
					row[StringDecoder.Decode("ᒻᓎᓚᓞᓎᓜᓝᓎᓍᒾᓜᓊᓐᓎ")] = detail.ReserveUsageCount;
					row[StringDecoder.Decode("ᒻᓘᓠᒿᓎᓛᓜᓒᓘᓗ")] = detail.DeploymentTypeId;

					resultTable.Rows.Add(row);
				}
			}
			return resultTable;
		}

		/// <summary>
		/// Reads every row of the current result set and leaves the reader at its end, so callers
		/// must call NextResult to reach the next set.
		/// </summary>
		internal static List<PreviousUsageDetail> ReadPreviousUsageDetails(DataReaderWrapper rdr)
		{
			var details = new List<PreviousUsageDetail>();

			while (rdr.Read())
			{
				int licenseId = rdr.GetInt32ByName(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒲᓍ"));
				long usageCount = rdr.GetInt64ByName(StringDecoder.Decode("ᒹᓛᓎᓟᓒᓘᓞᓜᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝ"));
				long reserveUsageCount = rdr.GetInt64ByName(StringDecoder.Decode("ᒹᓛᓎᓟᓒᓘᓞᓜᒻᓎᓚᓞᓎᓜᓝᓎᓍᒾᓜᓊᓐᓎ"));
				Guid deploymentTypeId = rdr.GetGuidByName(StringDecoder.Decode("ᒷᓎᓠᒻᓘᓠᒿᓎᓛᓜᓒᓘᓗ"));

				PreviousUsageDetail d = new PreviousUsageDetail();
				d.SetLicenseId (licenseId);
				d.SetReserveUsageCount(reserveUsageCount);
				d.SetUsageCount(usageCount);
				d.SetDeploymentTypeId(deploymentTypeId);
				details.Add(d);
			}
			return details;
		}

		/// <summary>
		/// Builds one detail per row and derives its maximum from the matching volume license. When
		/// volumes is null or no license matches, the maximum stays 0 and no range check runs.
		/// </summary>
		internal static LicenseUsageDetailCollection ReadUsageDetails(DataReaderWrapper rdr, VolumeLicense[] volumes, DateTime dbServerDateTime, bool throwOutOfRangeExceptions)
		{
		    // Set on entry, so every read path, including the plain ReadLicenseUsage, leaves the
		    // flag true.
		    ForceReadFromDatabaseParameter = true;
			LicenseUsageDetailCollection items = new LicenseUsageDetailCollection();
			while (rdr.Read())
			{
				Guid key                          = rdr.GetGuidByName(StringDecoder.Decode("ᒲᒭ"));
				Guid systemActivationId           = rdr.GetGuidByName(StringDecoder.Decode("ᒼᓢᓜᓝᓎᓖᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"));
				int licenseId                     = rdr.GetInt32ByName(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒲᓍ"));
				VolumeType volumeType             = rdr.GetVolumeType(StringDecoder.Decode("ᓟᓘᓕᓞᓖᓎᒽᓢᓙᓎ"));
				DateTime? expirationDate          = rdr.GetNullableDateTime(StringDecoder.Decode("ᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎ"));
				long usageCount                   = rdr.GetInt64ByName(StringDecoder.Decode("ᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝ"));
				DateTime? periodStart             = rdr.GetNullableDateTime(StringDecoder.Decode("ᒹᓎᓛᓒᓘᓍᒼᓝᓊᓛᓝ"));
				// Periodic rows default to the first period and other rows to NotSet; a matching
				// periodic license below overrides this.
				VolumeLicense.PeriodEnum periodicVolumeTime = volumeType == VolumeType.Periodic ? VolumeLicense.PeriodEnum.First : VolumeLicense.PeriodEnum.NotSet;
				long maxVolume                    = 0;

				if (volumes != null)
				{
					// SingleOrDefault throws if two volumes share a license id.
					VolumeLicense license = volumes.SingleOrDefault(v => v.LicenseID == licenseId);
					if (license != null)
					{
						switch (volumeType)
						{
							case VolumeType.Absolute:
								// A negative license maximum is clamped to 0; for example, -5
								// gives a maximum of 0.
								maxVolume = Math.Max(0, license.AbsoluteVolumeMax);
								break;
							case VolumeType.Periodic:
								maxVolume = Math.Max(0, license.PeriodicVolumeMax);
								// For periodic lines the stored period start and expiration are
								// replaced by values computed from the license at the server time,
								// so callers see the current period even if the row holds an older
								// one.
								periodStart = license.PeriodStart(dbServerDateTime);
								periodicVolumeTime = license.PeriodicVolumeTime;
								expirationDate = license.PeriodExpiration(dbServerDateTime);
								break;
							case VolumeType.Expiring:
								// An expiring row with no date, or with a date the license does
								// not list, keeps a maximum of 0.
								if (expirationDate.HasValue)
								{
									if (license.ExpirableVolumes.ContainsKey(expirationDate.Value))
									{
                                        maxVolume = license.ExpirableVolumes[expirationDate.Value];
									}
								}
								break;
						}
						// Equal counts are allowed; usage 120 against a maximum of 100 throws, and
						// so does any positive count on a line whose maximum stayed 0.
						if (throwOutOfRangeExceptions && maxVolume < usageCount)
							throw new ApplicationException(string.Format(StringDecoder.Decode("ᒼᓝᓘᓛᓎᓍᒉᓞᓜᓊᓐᓎᒉᒑᓤᒙᓦᒒᒉᓠᓎᓗᓝᒉᓊᓋᓘᓟᓎᒉᓝᓑᓎᒉᓜᓙᓎᓌᓒᓏᓒᓎᓍᒉᓖᓊᓡᒉᒑᓤᒚᓦᒒᒗ"), usageCount, maxVolume));
					}
				}

				// The update time is read as UTC, and the row version travels with the detail for
				// later updates.
				DateTime timePolicy = rdr.GetUtcDateTimeByName(StringDecoder.Decode("ᒾᓙᓍᓊᓝᓎᓍ"));
				Guid rowVersion = rdr.GetGuidByName(StringDecoder.Decode("ᒿᓎᓛᓜᓒᓘᓗ"));
				LicenseUsageDetailData usage = new LicenseUsageDetailData(key, systemActivationId, licenseId, volumeType, expirationDate, usageCount, periodStart, timePolicy, rowVersion, maxVolume, periodicVolumeTime);
				items.Add(usage);
			}
			return items;
		}

		/// <summary>
		/// Reads the current license usage and writes each volume line back through the given command.
		/// </summary>
		internal void ExecuteUsageUpdates(DbCommand cmd, Guid systemActivationId, IEnumerable<VolumeLicense> volumes, DateTime dbServerDateTime)
		{
			// An array passed in is reused as is; any other sequence is copied once so the
			// repeated lookups below don't re-enumerate it.
			VolumeLicense[] volumesArray            = (volumes as VolumeLicense[]) ?? volumes.ToArray();
			// ReadLicenseUsage opens its own connection, separate from the one behind cmd, and the
			// lines it returns drive the updates.
			LicenseUsageDetailCollection items = ReadLicenseUsage(systemActivationId, volumesArray, dbServerDateTime);
			cmd.CommandType                       = CommandType.Text;
			// One text command is reused for every line; only its parameters change per call.
			cmd.CommandText                       = StringDecoder.Decode("ᒾᒹᒭᒪᒽᒮᒉᓍᓋᓘᒗᒵᓒᓌᒾᓜᓊᓐᓎᒭᓎᓝᓊᓒᓕᒉᒼᒮᒽᒉᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝᒉᒦᒉᒩᓙᒾᓜᓊᓐᓎᒶᓊᓡᒕᒉᒾᓙᓍᓊᓝᓎᓍᒉᒦᒉᒼᓂᒼᒾᒽᒬᒭᒪᒽᒮᒽᒲᒶᒮᒑᒒᒉᓀᒱᒮᒻᒮᒉᒼᓢᓜᓝᓎᓖᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍᒉᒦᒉᒩᓙᒼᓢᓜᓝᓎᓖᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍᒉᒪᒷᒭᒉᒵᓒᓌᓎᓗᓜᓎᒲᓍᒉᒦᒉᒩᓙᒵᓒᓌᓎᓗᓜᓎᒲᓍᒉᒪᒷᒭᒉᒑᒑᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎᒉᒥᒧᒉᒜᒉᒪᒷᒭᒉᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎᒉᒦᒉᒩᓙᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎᒒᒉᒸᒻᒉᒑᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎᒉᒦᒉᒜᒉᒪᒷᒭᒉᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎᒉᒦᒉᒩᓙᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎᒉᒪᒷᒭᒉᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎᒉᒧᒦᒉᒼᓂᒼᒾᒽᒬᒭᒪᒽᒮᒽᒲᒶᒮᒑᒒᒒᒉᒒᒪᒷᒭᒉᒾᓜᓊᓐᓎᒬᓘᓞᓗᓝᒉᒧᒉᒩᓙᒾᓜᓊᓐᓎᒶᓊᓡ");
			foreach (var usageLine in items)
			{
				VolumeLicense license = volumesArray.FirstOrDefault(x => x.LicenseID == usageLine.LicenseId);
				long maxVolume = 0;
				DateTime? exp = null;
				// A missing license or a non-positive maximum yields 0 for periodic and absolute
				// lines, and these lines pass no expiration date. Expiring lines must carry a
				// date, and their maximum is the license's amount for that date, or 0 if it is not
				// listed.
				switch (usageLine.VolumeType)
				{
						case VolumeType.Periodic:
							maxVolume = license != null && license.PeriodicVolumeMax > 0 ? license.PeriodicVolumeMax : 0;
							break;
						case VolumeType.Absolute:
							maxVolume = license != null && license.AbsoluteVolumeMax > 0 ? license.AbsoluteVolumeMax : 0;
							break;
						case VolumeType.Expiring:
							if (!usageLine.ExpirationDate.HasValue)
							{
								throw new ApplicationException(string.Format(StringDecoder.Decode("ᒮᓡᓙᓒᓛᓒᓗᓐᒉᓟᓘᓕᓞᓖᓎᒉᓛᓎᓚᓞᓒᓛᓎᓜᒉᓎᓡᓙᓒᓛᓊᓝᓒᓘᓗᒉᓍᓊᓝᓎᒕᒉᓋᓞᓝᒉᓎᓡᓙᓒᓛᓊᓝᓒᓘᓗᒉᓍᓊᓝᓎᒉᓒᓜᒉᓗᓞᓕᓕᒗᒉᓤᒙᓦ"), usageLine));
							}
							exp = usageLine.ExpirationDate;
							maxVolume = license != null && license.ExpirableVolumes.ContainsKey((DateTime)exp) ? license.ExpirableVolumes[(DateTime)exp] : 0;
							break;
				}

				// Volume lines are written back, station and reserve-station lines are skipped,
				// and any other type throws.
				switch (usageLine.VolumeType)
				{
					case VolumeType.Absolute:
					case VolumeType.Periodic:
					case VolumeType.Expiring:
						WriteLicenseUsageAdoCommand(cmd, systemActivationId, usageLine.LicenseId, usageLine.VolumeType, exp, maxVolume);
						continue;
					case VolumeType.Station:
					case VolumeType.StationReserve:
						continue;
					default:
						throw new ApplicationException(string.Format(StringDecoder.Decode("ᒾᓗᓎᓡᓙᓎᓌᓝᓎᓍᒉᓟᓘᓕᓞᓖᓎᒉᓝᓢᓙᓎᒣᒉᓤᒙᓦ"), usageLine.VolumeType));
				}
			}
		}

		/// <summary>
		/// Clears and refills the parameters so the same command can run once per line; the volume
		/// type is sent as its int value and a null expiration as DBNull. The affected-row count
		/// from ExecuteNonQuery is ignored.
		/// </summary>
		static void WriteLicenseUsageAdoCommand(DbCommand ioCommand, Guid systemActivationId, int licenseId, VolumeType volumeType, DateTime? expirationDate, long maxVolume)
		{
			ioCommand.Parameters.Clear();
			ioCommand.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒼᓢᓜᓝᓎᓖᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᒲᓍ"), systemActivationId));
			ioCommand.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), licenseId));
			ioCommand.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒿᓘᓕᓞᓖᓎᒽᓢᓙᓎ"), (int)volumeType));
			ioCommand.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒭᓊᓝᓎ"), expirationDate == null ? DBNull.Value : (object)expirationDate));
			ioCommand.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᓙᒾᓜᓊᓐᓎᒶᓊᓡ"), maxVolume));
			ioCommand.ExecuteNonQuery();
		}
	}
}
