/*
 * Wraps another transient-error strategy so that a retry policy stops once the write has already
 * landed. Each IsTransient call reads the stored commit count through the ICommitCounter. If that
 * count equals the expected count, the exception is reported as not transient; otherwise the inner
 * strategy decides.
 */
using Microsoft.Practices.TransientFaultHandling;

namespace Galtarix.Licensing
{
    internal class ExactlyOnceErrorDetection : ITransientErrorDetectionStrategy
    {
        private readonly ITransientErrorDetectionStrategy innerStrategy;

        private readonly ICommitCounter commitCounter;

        /// <summary>
        /// Last count read from the database; null until the first read.
        /// </summary>
        private long? observedCommitCount;

        public long? ObservedCommitCount
        {
            get
            {
                return observedCommitCount;
            }
            private set
            {
                observedCommitCount = value;
            }
        }

        public ExactlyOnceErrorDetection(ITransientErrorDetectionStrategy strategy, ICommitCounter exactlyOnceExecution)
        {
            innerStrategy = strategy;
            commitCounter = exactlyOnceExecution;
        }

        /// <summary>
        /// Reads the database only if nothing has been observed yet. After that it compares the
        /// last observed value without reading again.
        /// </summary>
        public bool IsCommitted
        {
            get
            {
                if (!ObservedCommitCount.HasValue)
                {
                    RefreshIsCommitted();
                }
                if (ObservedCommitCount.HasValue)
                {
                    long? expectedCommitCount = commitCounter.ExpectedCommitCount;
                    long? num = ObservedCommitCount;
                    // Both must have values and be equal, so a null expectation never counts as
                    // committed.
                    return (expectedCommitCount.GetValueOrDefault() == num.GetValueOrDefault() && expectedCommitCount.HasValue == num.HasValue);
                }
                return false;
            }
        }

        public bool IsTransient(global::System.Exception ex)
        {
            if (RefreshIsCommitted())
            {
                return false;
            }
            return innerStrategy.IsTransient(ex);
        }

        private bool RefreshIsCommitted()
        {
            ObservedCommitCount = commitCounter.ReadCommitCount();
            long? expectedCommitCount = commitCounter.ExpectedCommitCount;
            long? num = ObservedCommitCount;
            return expectedCommitCount.GetValueOrDefault() == num.GetValueOrDefault() && expectedCommitCount.HasValue == num.HasValue;
        }
    }
}
