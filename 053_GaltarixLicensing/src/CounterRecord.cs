/*
 * Tracks one counter row, keyed by a random Guid, and the commit count expected to be stored for
 * it, so a caller can tell whether a database write already took effect. ReserveCommit must come
 * before CompleteCommit. The first reserve reads the stored count and adds one. Completion then
 * advances, replaces or clears that expectation and raises Released. QueryCommitCount opens its
 * own retrying connection for each read, and Dispose runs one parameterized command against the
 * same Id.
 */
using System;
using System.Data.SqlClient;
using System.Threading;
using Microsoft.Practices.EnterpriseLibrary.WindowsAzure.TransientFaultHandling.SqlAzure;
using Microsoft.Practices.TransientFaultHandling;

namespace Galtarix.Licensing
{
    internal class CounterRecord : IDisposable
    {
        private readonly string connectionString;
        private bool disposed;
        /// <summary>
        /// Raised from CompleteCommit's finally block, so subscribers hear about every completion,
        /// whether it succeeded or not.
        /// </summary>
        private Action<CounterRecord> released;
        private bool commitReserved;
        /// <summary>
        /// Set once from Guid.NewGuid in the constructor and used as the SQL parameter in every
        /// query and in Dispose.
        /// </summary>
        private Guid id;
        private string systemId;
        /// <summary>
        /// Null means no count has been read yet, or a failed commit without a seed cleared it; the
        /// next ReserveCommit then reads the database again.
        /// </summary>
        private long? expectedCommitCount;

        /// <summary>
        /// The accessors add and remove handlers without a lock. Each one reads the delegate,
        /// builds the combined or reduced delegate, and swaps it in only if the field still holds
        /// what was read. If another thread changed the field in between, CompareExchange returns
        /// the newer value and the loop retries, so no concurrent change is lost.
        /// </summary>
        public event Action<CounterRecord> Released
        {
            add
            {
                Action<CounterRecord> action = released;
                Action<CounterRecord> comparand;
                do
                {
                    comparand = action;
                    Action<CounterRecord> value2 = (Action<CounterRecord>)Delegate.Combine(comparand, value);
                    action = Interlocked.CompareExchange(ref released, value2, comparand);
                }
                while (action != comparand);
            }
            remove
            {
                Action<CounterRecord> action = released;
                Action<CounterRecord> comparand;
                do
                {
                    comparand = action;
                    Action<CounterRecord> value2 = (Action<CounterRecord>)Delegate.Remove(comparand, value);
                    action = Interlocked.CompareExchange(ref released, value2, comparand);
                }
                while (action != comparand);
            }
        }

        public Guid Id
        {
            get
            {
                return id;
            }
            private set
            {
                id = value;
            }
        }

        public string SystemId
        {
            get
            {
                return systemId;
            }
            private set
            {
                systemId = value;
            }
        }

        public long? ExpectedCommitCount
        {
            get
            {
                return expectedCommitCount;
            }
            private set
            {
                expectedCommitCount = value;
            }
        }

        public CounterRecord(string systemId, string connectionString)
        {
            SystemId = systemId;
            this.connectionString = connectionString;
            Id = Guid.NewGuid();
        }

        /// <summary>
        /// Returns the count the next commit should leave behind. Example: nothing is cached and
        /// the database returns 7, so 8 is cached and returned. After a successful completion
        /// advances it to 9, the next reserve returns 9 without a query.
        /// </summary>
        public long ReserveCommit()
        {
            // A second reserve before CompleteCommit throws, so reservations and completions must
            // alternate.
            if (commitReserved)
            {
                throw new InvalidOperationException(string.Format(StringDecoder.Decode("ᒮᓡᓊᓌᓝᓕᓢᒸᓗᓌᓎᒮᓡᓎᓌᓞᓝᓒᓘᓗᒉᓏᓘᓛᒉᒐᓤᒙᓦᒐᒉᓒᓜᒉᓊᓕᓛᓎᓊᓍᓢᒉᓒᓗᒉᓞᓜᓎᒗᑶᑳᒫᓎᒉᓜᓞᓛᓎᒉᓝᓑᓊᓝᒉᒻᓎᓕᓎᓊᓜᓎᒮᓡᓙᓎᓌᓝᓎᓍᒬᓘᓞᓗᓝᒉᓠᓊᓜᒉᓌᓊᓕᓕᓎᓍᒗ"), Id));
            }
            commitReserved = true;
            if (!ExpectedCommitCount.HasValue)
            {
                ExpectedCommitCount = QueryCommitCount(connectionString, Id);
                AdvanceSeed();
            }
            return ExpectedCommitCount.Value;
        }

        /// <summary>
        /// newSeed, when given, replaces the expectation first, and success then advances it: seed
        /// 12 with success leaves 13. A failure with no seed clears the expectation so the next
        /// reserve re-reads the database. A failure with a seed keeps the seed.
        /// </summary>
        public void CompleteCommit(bool success, long? newSeed)
        {
            if (!commitReserved)
            {
                throw new InvalidOperationException(string.Format(StringDecoder.Decode("ᒮᓡᓊᓌᓝᓕᓢᒸᓗᓌᓎᒮᓡᓎᓌᓞᓝᓒᓘᓗᒉᓏᓘᓛᒉᒐᓤᒙᓦᒐᒉᓒᓜᒉᓗᓘᓝᒉᓒᓗᒉᓞᓜᓎᒗᑶᑳᒫᓎᒉᓜᓞᓛᓎᒉᓝᓑᓊᓝᒉᒵᓘᓌᓔᒮᓡᓙᓎᓌᓝᓎᓍᒬᓘᓞᓗᓝᒉᓠᓊᓜᒉᓌᓊᓕᓕᓎᓍᒗ"), Id));
            }
            try
            {
                if (newSeed.HasValue)
                {
                    ExpectedCommitCount = newSeed;
                }
                if (success)
                {
                    AdvanceSeed();
                    return;
                }
                if (!newSeed.HasValue)
                {
                    ExpectedCommitCount = null;
                }
            }
            finally
            {
                // Runs on every path, including the early return after success, so the record can
                // be reserved again and Released always fires.
                commitReserved = false;
                if (released != null)
                {
                    released(this);
                }
            }
        }

        /// <summary>
        /// Adds one without overflowing. The lifted comparison is false for null, so null becomes
        /// 1, long.MaxValue wraps to 1, and 41 becomes 42.
        /// </summary>
        private void AdvanceSeed()
        {
            if (ExpectedCommitCount < long.MaxValue && ExpectedCommitCount.HasValue)
            {
                ExpectedCommitCount = ExpectedCommitCount + 1L;
                return;
            }
            ExpectedCommitCount = 1L;
        }

        /// <summary>
        /// disposed is set only after the command runs, so if opening or executing throws, a later
        /// Dispose call tries again.
        /// </summary>
        public void Dispose()
        {
            if (disposed)
            {
                return;
            }
            using (ReliableSqlConnection reliableSqlConnection = new ReliableSqlConnection(connectionString, RetryConfiguration.SqlRetryPolicy, RetryConfiguration.SqlRetryPolicy))
            {
                reliableSqlConnection.Open();
                using (SqlCommand sqlCommand = reliableSqlConnection.CreateCommand())
                {
                    sqlCommand.CommandType = global::System.Data.CommandType.Text;
                    sqlCommand.CommandText = StringDecoder.Decode("ᒭᒮᒵᒮᒽᒮᒉᒯᒻᒸᒶᒉᓕᓒᓌᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗᒼᓝᓊᓝᓞᓜᒉᓀᒱᒮᒻᒮᒉᒲᒭᒦᒩᓙᒲᓍ");
                    sqlCommand.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᒩᓙᒲᓍ"), (object)Id));
                    reliableSqlConnection.ExecuteCommand(sqlCommand);
                }
            }
            disposed = true;
        }

        /// <summary>
        /// Static, so a count can be read by Id without an instance. Returns 0 when the query
        /// yields no row; otherwise it returns the named Int64 column of the first row only.
        /// </summary>
        internal static long QueryCommitCount(string connectionString, Guid id)
        {
            long result = 0L;
            using (ReliableSqlConnection reliableSqlConnection = new ReliableSqlConnection(connectionString, RetryConfiguration.SqlRetryPolicy, RetryConfiguration.SqlRetryPolicy))
            {
                reliableSqlConnection.Open();
                using (SqlCommand sqlCommand = reliableSqlConnection.CreateCommand())
                {
                    sqlCommand.CommandType = global::System.Data.CommandType.Text;
                    sqlCommand.CommandText = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒬᓘᓖᓖᓒᓝᒬᓘᓞᓗᓝᒉᒯᒻᒸᒶᒉᓕᓒᓌᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗᒼᓝᓊᓝᓞᓜᒉᓀᒱᒮᒻᒮᒉᒲᒭᒦᒩᓙᒲᓍ");
                    sqlCommand.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᒩᓙᒲᓍ"), (object)id));
                    using (DataReaderWrapper reader = new DataReaderWrapper(reliableSqlConnection.ExecuteCommand<global::System.Data.IDataReader>(sqlCommand)))
                    {
                        if (reader.Read())
                        {
                            result = reader.GetInt64ByName(StringDecoder.Decode("ᒬᓘᓖᓖᓒᓝᒬᓘᓞᓗᓝ"));
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Always queries the database, unlike ExpectedCommitCount, which is cached.
        /// </summary>
        public long ReadCommitCount()
        {
            return QueryCommitCount(connectionString, Id);
        }
    }
}
