/*
 * Declares the contract of a client context, which submits, cancels and receives pushed statuses
 * for work items, and of a strategy that starts and stops polling it.
 */
using System.Collections.Concurrent;

namespace DasClientLibrary
{
    public interface IDasClientContext
    {
        bool SubmitWorkItem(DasWorkItem workItem);
        bool CancelWorkItem(DasWorkItem workItem);
        void Push(string conversationId, WorkItemStatus status, string response);
        void Polling(IDasClientContext context);
    }
    public interface IPollingStrategy
    {
        void startPolling(IDasClientContext context);
        void stopPolling(IDasClientContext context);
    }
}
