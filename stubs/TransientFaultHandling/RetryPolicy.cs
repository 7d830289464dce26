// Stands in for the retry policy of the transient-fault-handling application block, which no registry serves.
// It hands the retries on to Polly.
using System;
using Polly;

namespace Microsoft.Practices.TransientFaultHandling
{
    public class RetryPolicy
    {
        private readonly ISyncPolicy m_oPolicy;

        public RetryPolicy(ISyncPolicy oPolicy)
        {
            m_oPolicy = oPolicy;
        }

        /// <summary>Runs the action, and runs it again while it fails with a transient error and retries are left.</summary>
        public void ExecuteAction(Action action)
        {
            m_oPolicy.Execute(action);
        }
    }
}
