using System.Net.WebSockets;
using System.Text.Json.Nodes;
using System.Collections.Concurrent;
using System.Text.Json;

namespace DasClientLibrary
{
/// <summary>
/// Base provider for submitting, cancelling and notifying work items.
/// </summary>
internal class DasServiceProvider
{
    /// <summary>
    /// Every operation in this base does nothing; derived providers supply the behaviour.
    /// </summary>
    public DasServiceProvider()
    {
    }

    /// <summary>
    /// Callback for reporting status back. It stays null until assigned.
    /// </summary>
    public NotifyWorkItemDelegate Notifier {get;set;}

    /// <summary>
    /// Submits a work item.
    /// </summary>
    /// <param name="wi">The work item to submit.</param>
    public virtual void Submit(DasWorkItem wi){
    }
    /// <summary>
    /// Cancels a work item.
    /// </summary>
    /// <param name="wi">The work item to cancel.</param>
    public virtual void Cancel(DasWorkItem wi)
    {
    }

    /// <summary>
    /// Submits a cancellation request for a work item.
    /// </summary>
    /// <param name="conversationId">The conversation id of the work item to cancel.</param>
    public virtual void CancelWorkItem(string conversationId)
    {
    }

    /// <summary>
    /// Notify DAS (Design Automation Service).
    /// </summary>
    /// <param name="conversationId">The conversation id of the work item.</param>
    /// <param name="res">The response of the work item.</param>
    /// <remarks>
    /// This function may not be helpful because DasLocal does not provide reverse invoke mechanism.
    /// </remarks>
    public virtual void Notify(string conversationId, string res)
    {
    }     

}

} // namespace DasClientLibrary
