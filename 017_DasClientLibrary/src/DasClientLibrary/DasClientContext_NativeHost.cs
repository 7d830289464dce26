/*
 * Specializes DasClientContext for native callers: it stores the given polling strategy and
 * cancels a work item found by its string id through FindWorkItem.
 */
namespace DasClientLibrary
{
    internal class DasClientContext_NativeHost : DasClientContext
    {
        public DasClientContext_NativeHost(IPollingStrategy strategy)
        {
            PollingStategy = strategy;
        }

        internal void CancelWorkItem(string cId)
        {
            var wi = FindWorkItem(cId);
            CancelWorkItem(wi);
        }
    }
}
