namespace DasClientLibrary
{
/// <summary>
/// Represents a status message received for a work item.
/// </summary>
public class DasResponse
{
    /// <summary>
    /// Set once at construction. One instance is made per pushed message and consumed by
    /// DasClientContext.Polling.
    /// </summary>
    public DasResponse(string conversationId, WorkItemStatus status, string response)
    {
        ConversationId = conversationId;
        Status = status;
        Response = response;
    }

    public string ConversationId { get; private set; }
    public WorkItemStatus Status { get; private set; }
    public string Response { get; private set; }
}
}
