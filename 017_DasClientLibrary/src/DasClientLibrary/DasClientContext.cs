/*
 * Tracks submitted work items by conversation id and turns status messages from the shared host
 * into per-item callbacks. The constructor registers Push with the host, and Push only enqueues a
 * DasResponse. Nothing reaches a work item until Polling drains that queue, which is normally
 * driven by the IPollingStrategy assigned to PollingStategy. Polling stores the new status, runs
 * the matching callback and, on a final status, calls OnComplete and forgets the item. Submit and
 * cancel share the same dictionary, so an id is sent to the host only while it is newly tracked.
 * Dispose detaches from the host and the strategy before dropping all state.
 */
using System.Collections.Concurrent;
using System.Runtime.CompilerServices;
using System.Text.Json;

namespace DasClientLibrary
{
public class DasClientContext: IDasClientContext, IDisposable
{
    /// <summary>
    /// Null until PollingStategy is first set; Dispose stops it only when it has been set.
    /// </summary>
    IPollingStrategy PollingStrategyObject;
    
    /// <summary>
    /// Keyed by ConversationId and holds items from submission until a final status or
    /// cancellation; Polling drops responses whose id is not here.
    /// </summary>
    private ConcurrentDictionary<string, DasWorkItem> WorkItemDict = new ConcurrentDictionary<string, DasWorkItem>();
    /// <summary>
    /// Filled by Push on whatever thread the host notifies from and emptied by Polling, so host
    /// notifications never run work item callbacks directly.
    /// </summary>
    private ConcurrentQueue<DasResponse> MessageQueue = new ConcurrentQueue<DasResponse>();
    private readonly object PollingLock = new object();
    public DasClientContext()
    {
        DasClientHost.Instance.RegisterNotifier(Push);
    }

    /// <summary>
    /// Finalizer route to Dispose, so a context that was never disposed still unregisters Push when
    /// collected.
    /// </summary>
    ~DasClientContext()
    {
        Dispose();
    }
    /// <summary>
    /// Submits work to DasService.
    /// </summary>
    /// <param name="workItem"></param>
    /// <returns></returns>
    public bool SubmitWorkItem(DasWorkItem workItem)
    {
        if (workItem == null)
            return false;
        // A duplicate conversation id fails TryAdd, so the host is not called again, yet the
        // method still returns true; false only means a null item.
        if (WorkItemDict.TryAdd(workItem.ConversationId, workItem))
        {
            DasClientHost.Instance.Submit(workItem);
        }

        return true;
    }

    public bool CancelWorkItem(DasWorkItem workItem)
    {
        if (workItem == null)
            return false;
        // Only a tracked item is cancelled in the host, and removing it means Polling ignores
        // later responses for this id; an untracked item still returns true.
        if (WorkItemDict.TryRemove(workItem.ConversationId, out _))
        {
            DasClientHost.Instance.Cancel(workItem);
        }

        return true;
    }


    public IPollingStrategy PollingStategy { 
        get =>  PollingStrategyObject;
        // The old strategy is told to stop before the new one is started with this context.
        set {
            if(PollingStrategyObject != null)
            {
                PollingStrategyObject.stopPolling(this);
            }
            PollingStrategyObject = value;
            PollingStrategyObject.startPolling(this);
        }
    }

    /// <summary>
    /// Returns null for an unknown id instead of throwing.
    /// </summary>
    protected DasWorkItem? FindWorkItem(string conversationId)
    {
        if (WorkItemDict.ContainsKey(conversationId))
        {
            return WorkItemDict[conversationId];
        }
        return null;
    }

    /// <summary>
    /// Matches the notifier signature registered with the host; it only queues, so callbacks run
    /// later on whichever thread calls Polling.
    /// </summary>
    public void Push(string conversationId, WorkItemStatus status, string response)
    {
        MessageQueue.Enqueue(new DasResponse(conversationId, status, response));
    }


    public void Polling(IDasClientContext context)
    {
        // The argument must be a DasClientContext; the queue, dictionary and lock used here are
        // that object's, not necessarily this one's.
        DasClientContext clientContext = (DasClientContext)context;

        // Only one Polling call drains the queue at a time; an overlapping call leaves it to the
        // running one and later ticks.
        if (!System.Threading.Monitor.TryEnter(clientContext.PollingLock))
            return;
        try
        {
        // Keeps dequeuing until the queue is empty, including messages pushed while it drains.
        while (!clientContext.MessageQueue.IsEmpty)
        {
            DasResponse? resp;
            if (clientContext.MessageQueue.TryDequeue(out resp))
            {
                var conversationId = resp.ConversationId;
                var status = resp.Status;
                var response = resp.Response;
                            
                var dict = clientContext.WorkItemDict;
                if (dict.ContainsKey(conversationId))
                {
                    var wi = dict[conversationId];
                    // Status is stored before the callback, so handlers see the new value;
                    // eCancelled has no case and gets no callback but still completes below.
                    wi.Status = status;
                    switch(status)
                    {
                        case WorkItemStatus.ePending:
                            // A pending message must be JSON with data.id; for example
                            // {"data":{"id":"j42"}} sets JobId to "j42". A missing node or a
                            // non-string id throws out of Polling.
                            var resNode = System.Text.Json.Nodes.JsonNode.Parse(response);
                            wi.JobId =  resNode["data"]["id"].GetValue<string>();
                            wi.OnPending(response);
                            break;
                        case WorkItemStatus.eSuccess:
                            wi.OnSuccess(response);
                            break;
                        case WorkItemStatus.eFailedInstructions:
                            wi.OnFailure(response);
                            break;
                        case WorkItemStatus.eOutputFileReady:
                            wi.OnOutputFileReady(response);
                            break;
                        case WorkItemStatus.eOutputJsonReady:
                            wi.OnOutputJsonReady(response);
                            break;
                    }
                    // On a final status OnComplete runs once, then the item is removed, so later
                    // messages for the same id are dropped.
                    if (wi.Status == WorkItemStatus.eFailedInstructions ||
                        wi.Status == WorkItemStatus.eSuccess ||
                        wi.Status == WorkItemStatus.eCancelled)
                    {
                        //done!
                        wi.OnComplete();
                        //clean map
                        dict.TryRemove(wi.ConversationId, out _);
                    }
                }                
            }

        }
        }
        finally
        {
            // Released even when a callback or the JSON parse throws, so the next tick can drain
            // again.
            System.Threading.Monitor.Exit(clientContext.PollingLock);
        }

    }

    /// <summary>
    /// Stops polling, leaves the host's notifiers and drops tracked items and queued messages, so no
    /// callbacks follow.
    /// </summary>
    public void Dispose()
    {
        // Unregistering first stops new messages from arriving; the strategy is then asked to stop
        // before the state is cleared.
        DasClientHost.Instance.UnregisterNotifier(Push);
        if( PollingStrategyObject != null)
        {
            PollingStrategyObject.stopPolling(this);
        }
        WorkItemDict.Clear();
        MessageQueue.Clear();
    }
}
}
