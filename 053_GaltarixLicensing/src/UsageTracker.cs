/*
 * Tracks license usage for one activation and connection string. A cached usage collection is
 * guarded by a ReaderWriterLockSlim, and readers receive clones taken under the read lock.
 * ResolveUsage sends a transfer either to the cloud path, first initializing LicenseService for an
 * unchecked positive transfer, or to local processing. Local processing spreads a transfer amount
 * over a license's possible lines in their sorted order, filling each up to its maximum and
 * carrying the remainder on. Flush invalidates the LicenseCacheItem entry, and ThrowIfError raises
 * any exception that LicenseCacheItem recorded.
 */
using System;
using System.Linq;
using System.Threading;
using Galtarix.Licensing.Activation;
using Galtarix.Licensing.Activation.LicenseTypes;
using Galtarix.Licensing.SharedData;

namespace Galtarix.Licensing
{
    partial class UsageTracker
    {
        private readonly string _connectionString;

        private readonly LicenseActivationManager _activation;

        private DateTime _dbServerDateTime;

        /// <summary>
        /// Guards _cachedData: reads go through ReadLockScope, and writes are expected to use
        /// WriteLockScope.
        /// </summary>
        private readonly ReaderWriterLockSlim _lock = new ReaderWriterLockSlim();

        private LicenseUsageDetailCollection _cachedData = new LicenseUsageDetailCollection();

        internal DateTime DbServerDateTime
        {
            get { return _dbServerDateTime; }
            private set { _dbServerDateTime = value; }
        }

        public UsageTracker(string connectionString, LicenseActivationManager activation)
        {
            _connectionString = connectionString;
            _activation = activation;
        }

        public void Flush()
        {
            if (!String.IsNullOrEmpty(_activation.SerialNumber))
            {
                LicenseCacheItem.Invalidate(_connectionString, _activation, false);
            }
        }

        public LicenseUsageDetailCollection Data
        {
            get
            {
                // A clone is returned so callers can enumerate it after the lock is released
                // without seeing later list changes, although the item objects are shared.
                using (new ReadLockScope(_lock))
                {
                    return _cachedData.Clone();
                }
            }
        }

        public long Checksum
        {
            get
            {
                var data = Data;
                // Each line adds LicenseId + UsageCount + Version hash as a long; for example,
                // license 5, usage 40 and a hash of 100 contribute 145.
                return data.Sum(d => d.LicenseId + d.UsageCount + d.Version.GetHashCode());
            }
        }

        public LicenseUsageDetailCollection ResolveUsage(int vuMessageID, VolumeLicense vuTotal, VolumeLicense vuNew, long viTransferAmount)
        {
            if (RetryConfiguration.IsInCloudMode())
            {
                if (!LicenseService.IsLicenseChecked && viTransferAmount > 0)
                {
                    LicenseService.Initialize();
                }
                return IncrementActivationUsageDetail(vuMessageID, vuTotal, vuNew, viTransferAmount);
            }

            return ProcessTransferDataMessageLocally(vuTotal, vuNew, viTransferAmount);
        }

        /// <summary>
        /// The transfer amount is passed by reference, so the caller gets back whatever could not
        /// be placed in any line.
        /// </summary>
        LicenseUsageDetailCollection ProcessTransferDataMessageLocally(LicenseUsageDetailCollection existingData, VolumeLicense license, ref long viTransferAmount)
        {
            LicenseUsageDetailCollection data = new LicenseUsageDetailCollection();

            LicenseUsageDetailCollection possibleNewDetailLines = LicenseUsageDetailData.GetPossibleDetailLines(_activation.GetSystemActivationID(), _activation.GetDbServerDateTime(), license);
            foreach (LicenseUsageDetailData activationDetail in possibleNewDetailLines)
            {
                // Matches an existing line on the same four fields that make up Key, taking the
                // first match when there are several.
                LicenseUsageDetailData existingLine =
                    existingData.Where(
                            l =>
                            l.LicenseId == activationDetail.LicenseId &&
                            l.ExpirationDate == activationDetail.ExpirationDate &&
                            l.VolumeType == activationDetail.VolumeType &&
                            l.SystemActivationId == activationDetail.SystemActivationId).
                        FirstOrDefault();

                // Expired lines (dated before the database server date) and calls with nothing
                // left to place keep the existing line unchanged; a missing existing line produces
                // no output line.
                if ((activationDetail.ExpirationDate != null && activationDetail.ExpirationDate.Value.Date < _activation.GetDbServerDateTime().Date) || viTransferAmount <= 0)
                {
                    if (existingLine != null) data.Add(existingLine);
                    continue;
                }

                Int64 currentUsageCount = (existingLine == null) ? 0 : existingLine.UsageCount;
                // Caps usage at the line maximum; for example, current usage 80, transfer 50 and
                // maximum 100 give 100, so 20 is used here and 30 carries over to the next line.
                Int64 adjustedUsageCount = currentUsageCount + viTransferAmount < activationDetail.MaxUsage
                                               ? currentUsageCount + viTransferAmount
                                               : activationDetail.MaxUsage;

                Int64 adjustedViTransferAmount = adjustedUsageCount - currentUsageCount;
                viTransferAmount = viTransferAmount - adjustedViTransferAmount;
                // The new line gets fresh UniqueId and Version GUIDs and takes Updated from the
                // template, which is DateTime.MinValue.
                data.Add(new LicenseUsageDetailData(Guid.NewGuid(), _activation.GetSystemActivationID(), activationDetail.LicenseId, activationDetail.VolumeType, activationDetail.ExpirationDate,
                                                    adjustedUsageCount, activationDetail.PeriodStart, activationDetail.Updated, Guid.NewGuid(), activationDetail.MaxUsage, activationDetail.PeriodTime));
            }
            return data;
        }

        public void ThrowIfError()
        {
            Exception exception = LicenseCacheItem.SynchronousExceptionCheck();
            if (exception != null)
            {
                // Rethrowing with throw exception restarts the exception's stack trace at this
                // method.
                throw exception;
            }
        }
    }
}
