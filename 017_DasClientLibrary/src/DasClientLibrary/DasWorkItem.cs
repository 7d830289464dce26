using System.Collections.Concurrent;
using System.Runtime.CompilerServices;
using System.Text.Json;

using System.Text.Json.Nodes;

namespace DasClientLibrary
{
    /// <summary>
    /// One named activity argument. In DasLocalWorkItem's payload, ValueType becomes the JSON key
    /// that holds Value.
    /// </summary>
    public class ActivityArgument
    {
        public ActivityArgument(string name, string valueType, string verb, string value) 
        { 
            Name = name;
            ValueType = valueType;
            Verb = verb;
            Value = value;
        }
        public string Name { get; set; }
        public string Value { get; set; }
        public string Verb { get; set; }

        public string ValueType { get; set; }
    };


/// <summary>
/// Represents a work item for processing.
/// </summary>
/// <remarks>
/// This class serves as the base class for specific work item types.
/// </remarks>
public class DasWorkItem : IDisposable
{
    #region Private field

    /// <summary>
    /// Cached payload text. It stays null until it is generated or set.
    /// </summary>
    protected string mPayload;

    #endregion

    #region virtual member functions of Dispose Pattern

    /// <summary>
    /// Dispose
    /// </summary>
    public void Dispose()
{
            // The base holds no resources; derived types override Dispose(bool).
            Dispose(true);
            GC.SuppressFinalize(this);

        }
    /// <summary>
    /// Cleans up unreferenced resources. 
    /// </summary>
    /// <param name="disposing"></param>
    protected virtual void Dispose(bool disposing)
    {
        
    }

    #endregion

    /// <summary>
    /// Generates the payload for the work item.
    /// </summary>
    protected virtual void GeneratePayload()
    {
        // Generate dynamic payload based on the context
    }
    /// <summary>
    /// Gets or sets the conversation ID for the work item.
    /// </summary>
    /// <remarks>
    /// Please note that: Conversation id is the unique id to identify a work item in the system.
    /// JobId is the output id from DasServerHost.
    /// </remarks>
    public virtual string ConversationId { get; set; }
    /// <summary>
    /// DasClientContext fills this from data.id of the pending response.
    /// </summary>
    public virtual string JobId { get; set; }
    /// <summary>
    /// Gets or sets the payload type.
    /// </summary>
    /// <remarks>
    /// This property determines the nature of the payload, influencing how it is handled
    /// during submission and processing. 
    /// The valid values are:
    /// Inline Type (Type = 1): The payload is embedded directly within the WorkItem and submitted inline. This type is suitable for smaller payloads that can be efficiently transmitted and processed without the need for external storage. 
    /// OSS Type (Type = 2): he payload is not embedded directly within the WorkItem. Instead, the WorkItem contains a reference to a raw payload located in an Object Store Service (OSS). This type is appropriate for larger payloads that need to be stored externally and retrieved as needed.
    /// Auditing Type (Type = 4): A WorkItem with a payload that contains an array of other Work Item objects, enabling batch processing and auditing of multiple work items together. This type is ideal for scenarios requiring bulk operations or grouped handling of related tasks.
    /// </remarks>
    public virtual int Type {get; set;}
    /// <summary>
    /// Gets or sets the priority of the work item.
    /// </summary>
    /// <remarks>
    /// The valid values are:
    ///  High - 1,
    ///  Medium - 2,
    ///  Low - 3
    /// </remarks>
    public virtual WorkItemPriority  Priority {get; set;}
    /// <summary> 
    /// Gets or sets the payload of the work item.
    /// </summary>
    /// <remarks>
    /// Please note that: Payload is encapsulated with a single ”data” member that is a JSON object.
    /// </remarks>
    public virtual string Payload
    {
        get
        {
            // Every read calls GeneratePayload first. The base version does nothing, so the base
            // returns only what was set.
            GeneratePayload();
            return mPayload;
        }
        set { mPayload = value; }
    }

    /// <summary>
    /// Gets or sets the status of the work item.
    /// </summary>
    public virtual WorkItemStatus Status {get; set;}

    /// <summary>
    /// Called whe the work item is pended.
    /// </summary>
    /// <param name="res">JSon string containing the response from server.</param>
    /// <remarks>
    /// The developer can customerize its behavior to update the UI elements.
    /// </remarks>
    public virtual void OnPending(string res){
    }
    /// <summary>
    /// Called whe the work item is in progress.
    /// </summary>
    /// <param name="res">JSon string containing the response from server.</param>
    /// <remarks>
    /// The developer can customerize its behavior to update the UI elements.
    /// </remarks>
    public virtual void OnProgress(string res){
    }
    /// <summary>
    /// Called whe the work item is succeed.
    /// </summary>
    /// <param name="res">JSon string containing the response from server.</param>
    /// <remarks>
    /// The developer can customerize its behavior to update the UI elements.
    /// </remarks>
    public virtual void OnSuccess(string res){
    }
    /// <summary>
    /// Called whe the work item is failed.
    /// </summary>
    /// <param name="res">JSon string containing the response from server.</param>
    /// <remarks>
    /// The developer can customerize its behavior to update the UI elements.
    /// </remarks>
    public virtual void OnFailure(string res){}
    
    /// <summary>
    /// Called whe the work item is completed.
    /// </summary>
    ///<remarks>
    /// The developer can customerize its behavior to update the UI elements.
    /// </remarks>
    public virtual void OnComplete(){
    }
    /// <summary>
    /// Called whe the work item is ready to download some file as Url in the remote server.
    /// </summary>
    /// <param name="res">JSon string containing the response from server.</param>
    public virtual void OnOutputFileReady(string res){
    }
    /// <summary>
    /// Called whe the work item is ready to download some file as Url in the remote server.
    /// </summary>
    /// <param name="res">JSon string containing the response from server.</param>
    public virtual void OnOutputJsonReady(string res){
    }

    /// <summary>
    /// Empty by default. DasLocalWorkItem writes it as data.activityId.
    /// </summary>
    public virtual string ActivityId(){
        return "";
    }
    /// <summary>
    /// Get the allowed seconds after which the work item would expire.
    /// </summary>
    /// <returns>
    /// -1 default value, means the timeout value from das.local applies.
    /// </returns>
    public virtual int Timeout()
    {
        // DasLocalWorkItem treats values of zero or below as unset and sends no limit.
        return -1;
    }

    public virtual string Action()
    {
        // Written as the "action" member of DasLocalWorkItem's payload.
        return "PostWorkItem";
    }

    public virtual List<ActivityArgument> Arguments()
    {
        // Null means DasLocalWorkItem emits no "arguments" key; an empty list gives an empty
        // object.
        return null;
    }
}
}
