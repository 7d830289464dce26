// Stands in for the retry-policy factory of the transient-fault-handling application block, which no registry serves.
using System;
using System.Data.SqlClient;
using Polly;

namespace Microsoft.Practices.TransientFaultHandling
{
    public static class RetryPolicyFactory
    {
        /// <summary>
        /// Writes to SQL Server are tried up to four times, one, two and three seconds apart, when the connection
        /// or the command fails or times out. Other errors are not retried.
        /// </summary>
        public static RetryPolicy GetSqlWriteRetryPolicy()
        {
            return new RetryPolicy(Policy.Handle<SqlException>().Or<TimeoutException>()
                .WaitAndRetry(3, nAttempt => TimeSpan.FromSeconds(nAttempt)));
        }
    }
}
