/*
 * Builds the JSON request body for a local work item from its overridable hooks and caches it in
 * mPayload, which the inherited Payload getter returns. Its properties are plain auto-properties
 * and its notification handlers are empty, so it sends a payload but reacts to no callbacks unless
 * it is subclassed.
 */
using System.Text.Json.Nodes;

namespace DasClientLibrary
{
/// <summary>
/// Represents a work item in DasLocalClient.
/// </summary>
public class DasLocalWorkItem: DasWorkItem 
{
    protected override void GeneratePayload() 
    {
        // Generate dynamic payload based on the context
        if(!String.IsNullOrEmpty(mPayload))
            return;

        var node = new JsonObject();
        node["action"] = Action();
        node["conversationId"] = ConversationId;
        // Written as the enum's number, not its name.
        node["priority"] = (int)Priority;
        var data = new JsonObject();
        data["activityId"] = ActivityId();

        var timeout = Timeout();
        // A non-positive timeout, such as the base -1, leaves out LimitProcessingTimeSec.
        if(timeout > 0)
        {
            data["LimitProcessingTimeSec"] = timeout;           
        }

        var args = Arguments();
        // A null from Arguments() leaves out "arguments" entirely, while an empty list yields an
        // empty object.
        if(args != null)
        {
            var argsNode = new JsonObject();
            foreach(var arg in args)
            {
                var argNode = new JsonObject();
                // Keyed by the value type. For example, name Input, type url, verb get and value x
                // give "Input":{"url":"x","verb":"get"}. A repeated name overwrites the earlier
                // entry.
                argNode[arg.ValueType]=arg.Value;
                if(!String.IsNullOrEmpty(arg.Verb))
                {
                    argNode["verb"] = arg.Verb;
                }
                argsNode[arg.Name] = argNode;
            }
            data["arguments"] = argsNode;
        }

        node["data"] = data;
        mPayload = node.ToJsonString();

    }

    public override string ConversationId { get;  set; }
    public override string JobId { get;  set; }
    public override int Type { get;  set; }
    public override WorkItemPriority  Priority { get;  set; }
    public override WorkItemStatus Status { get;  set; }

        public override void OnPending(string res){
    }
    public override void OnProgress(string res){
    }
    public override void OnSuccess(string res){
    }
    public override void OnFailure(string res){
    }
    public override void OnComplete(){
    }
    public override void OnOutputFileReady(string res){
    }
    public override void OnOutputJsonReady(string res){
    }
}
}
