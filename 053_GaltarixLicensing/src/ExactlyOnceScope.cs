/*
 * Holds one reservation on a CounterRecord for the span of a using block and exposes the record's
 * counts through ICommitCounter. The constructor reserves the commit, and the caller sets
 * Succeeded and, optionally, CommitCountSnapshot during the work. Dispose then passes both to
 * CompleteCommit once.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.WindowsAzure.TransientFaultHandling.SqlAzure;

namespace Galtarix.Licensing
{
    internal class ExactlyOnceScope : ICommitCounter, IDisposable
    {
        private readonly CounterRecord record;

        private bool disposed;

        private bool succeeded;

        private long? commitCountSnapshot;

        public bool Succeeded
        {
            get
            {
                return succeeded;
            }
            set
            {
                succeeded = value;
            }
        }

        public long? CommitCountSnapshot
        {
            get
            {
                return commitCountSnapshot;
            }
            set
            {
                commitCountSnapshot = value;
            }
        }

        public ExactlyOnceScope(CounterRecord row)
        {
            record = row;
            // Throws if another unfinished scope already holds a reservation on this record.
            record.ReserveCommit();
        }

        public string SystemId
        {
            get
            {
                return record.SystemId;
            }
        }

        public Guid Id
        {
            get
            {
                return record.Id;
            }
        }

        public long? ExpectedCommitCount
        {
            get
            {
                return record.ExpectedCommitCount;
            }
        }

        public long ReadCommitCount()
        {
            return record.ReadCommitCount();
        }

        /// <summary>
        /// The flag is set after CompleteCommit returns, so a repeated Dispose does not complete
        /// the record twice.
        /// </summary>
        public void Dispose()
        {
            if (!disposed)
            {
                record.CompleteCommit(Succeeded, CommitCountSnapshot);
                disposed = true;
            }
        }
    }
}
