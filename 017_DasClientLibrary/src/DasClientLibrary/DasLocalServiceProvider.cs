/*
 * Runs work items on a locally launched engine over WebSockets. Submit queues an item by
 * conversation id and starts a 200 ms timer; each tick takes the eNotSubmitted items, launches the
 * engine process if none is running, opens a fresh socket, sends each payload with the API key
 * added, then reads status messages until the whole batch reaches a final state. Each received
 * status updates the queued item and is passed to every Notifier subscriber. Cancel uses a
 * separate long-lived socket, and queue entries leave the queue when a cancel is sent or their
 * batch finishes.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.WebSockets;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Timers;
using DasLocalLauncherLib;

namespace DasClientLibrary
{
    internal class DasLocalServiceProvider : DasServiceProvider
    {
        /// <summary>
        /// Guards replacing and connecting WSClient, which Cancel can reach from several threads.
        /// </summary>
        private readonly object WSClientLock = new();
        /// <summary>
        /// Makes checking for a running engine and launching one a single step, so only one tick
        /// starts a process and later ticks reuse the Url and ApiKey it set.
        /// </summary>
        private readonly object LaunchLock = new();

        private System.Timers.Timer ScheduleTimer = new System.Timers.Timer(200);
        /// <summary>
        /// Keyed by conversation id; TryAdd in Submit ignores a second item whose id is already
        /// queued.
        /// </summary>
        private ConcurrentDictionary<string, DasWorkItem> WorkItemQueue = new();

        private Logger Logger { get; } = new(Path.Combine(Path.GetTempPath(), $"das.provider-{Guid.NewGuid()}.log"), true);
        /// <summary>
        /// Used only by Cancel; each submitted batch opens its own ClientWebSocket.
        /// </summary>
        private ClientWebSocket WSClient { get; set; }
        public static DasLocalServiceProvider Instance => lazy.Value;
        public string Url { get; private set; }
        public string ApiKey { get; private set; }
        public Process DasLocalProcess { get; private set; }
        private DasLocalServiceProvider()
        {
            // Exceptions escaping this async handler could not be caught by the timer, so
            // OnTimerCallback catches and logs everything.
            ScheduleTimer.Elapsed += async (sender, e) => await OnTimerCallback();
            ScheduleTimer.AutoReset = true;
            WSClient = new();
            // Verbose logging is on only when DasLocalLogging is exactly "1".
            Logger.Verb = Environment.GetEnvironmentVariable("DasLocalLogging") == "1";
        }

        ~DasLocalServiceProvider()
        {
            if (WSClient != null && WSClient.State == WebSocketState.Open)
                WSClient.CloseAsync(WebSocketCloseStatus.NormalClosure, "completed", CancellationToken.None);
        }

        /// <summary>
        /// Launch and receive errors rethrown by SubmitWorkItems end up logged here, after their
        /// items were already reset to eNotSubmitted.
        /// </summary>
        private async Task OnTimerCallback()
        {
            try
            {
                await SubmitWorkItems();
            }
            catch (Exception e)
            {
                Logger.Log($"{DateTime.Now}: SubmitWorkItems error: {e}\n");
            }
        }

        private bool IsWindowsOS()
        {
            return RuntimeInformation.IsOSPlatform(OSPlatform.Windows);
        }

        private async Task SubmitWorkItems()
        {
            var notSubmittedWorkItems = WorkItemQueue.Where(i => i.Value.Status == WorkItemStatus.eNotSubmitted).ToList();
            if (notSubmittedWorkItems.Count > 0)
            {
                // The timer keeps firing every 200 ms while this batch is awaited; setting
                // eSubmitting takes these items out of the eNotSubmitted filter that later ticks
                // use.
                notSubmittedWorkItems.ForEach(i => i.Value.Status = WorkItemStatus.eSubmitting);
                Logger.Log($"{DateTime.Now}: timercallback count-{notSubmittedWorkItems.Count}\n");
                ClientWebSocket client = new ClientWebSocket();
                string engineRootPath = GetEngineRootPath();
                lock (LaunchLock)
                if (DasLocalProcess == null || DasLocalProcess.HasExited)
                {
                    DasLocalConfiguration config = new DasLocalConfiguration();
                    // Each variable overrides its default only when it parses, e.g.
                    // DasLocalMaxParallism "4" gives MaxParallelism 4 and DasLocalJobTimeout
                    // "00:05:00" gives five minutes, while an unset or non-numeric value keeps the
                    // default.
                    bool hasPort = Int32.TryParse(Environment.GetEnvironmentVariable("DasLoalPreferredPort"), out int port);
                    bool hasParallelism = Int32.TryParse(Environment.GetEnvironmentVariable("DasLocalMaxParallism"), out int parallelism);
                    bool hasIdleTimeout = TimeSpan.TryParse(Environment.GetEnvironmentVariable("DasLocalIdleTimeout"), out TimeSpan idleTimeout);
                    bool hasJobTimeout = TimeSpan.TryParse(Environment.GetEnvironmentVariable("DasLocalJobTimeout"), out TimeSpan jobTimeout);

                    bool hasMaxWorkingSet = int.TryParse(Environment.GetEnvironmentVariable("DasLocalMaxWorkingSetRate"), out int maxWorkingSet);
                    bool hasMaxCpu = int.TryParse(Environment.GetEnvironmentVariable("DasLocalMaxCpuRate"), out int maxCpu);

                    config.PreferredPort = hasPort ? port : config.PreferredPort;
                    config.MaxParallelism = hasParallelism ? parallelism : config.MaxParallelism;
                    config.IdleTimeout = hasIdleTimeout ? idleTimeout : config.IdleTimeout;
                    config.JobTimeout = hasJobTimeout ? jobTimeout : config.JobTimeout;
                    config.MaxCpuRate = hasMaxCpu ? maxCpu : config.MaxCpuRate;
                    config.MaxWorkingSetRate = hasMaxWorkingSet ? maxWorkingSet : config.MaxWorkingSetRate;
                    Logger.Log($"{DateTime.Now}: Das.Local startup config: {config.MaxParallelism},{config.JobTimeout},{config.IdleTimeout},{config.MaxCpuRate},{config.MaxWorkingSetRate}\n");

                    try
                    {
                        (Url, ApiKey, DasLocalProcess) = DasLocalLauncher.Instance.Launch(engineRootPath, config, null);
                    }
                    catch
                    {
                        // A failed launch leaves the items to the next tick, as a failed connect does.
                        notSubmittedWorkItems.ForEach(i => i.Value.Status = WorkItemStatus.eNotSubmitted);
                        throw;
                    }
                }
                // Url comes from the latest launch and is reused by later ticks while that process
                // keeps running.
                Uri uri = new Uri(Url);
                Logger.Log($"{DateTime.Now}: connect url-{uri}\n");
                try
                {
                    // A failed connect puts the batch back to eNotSubmitted and returns without
                    // throwing, so the next tick retries it.
                    await client.ConnectAsync(uri, CancellationToken.None);
                }
                catch(Exception e)
                {
                    Logger.Log($"{DateTime.Now}: connectAsync error: {e}\n");
                    notSubmittedWorkItems.ForEach(i => i.Value.Status = WorkItemStatus.eNotSubmitted);
                    return;
                }
                // A WebSocket allows one outstanding send at a time, so each send is awaited before
                // the next, and the receive loop below starts once all are sent. eSubmitted is set
                // only after a send finishes.
                foreach (var i in notSubmittedWorkItems)
                {
                    var payload = i.Value.Payload;
                    Logger.Log($"{DateTime.Now}: send payload: {payload}\n");
                    payload = UpdateAuthentication(ApiKey, payload);
                    var buffer = new ArraySegment<byte>(Encoding.UTF8.GetBytes(payload));

                    await client.SendAsync(buffer, WebSocketMessageType.Text, true, CancellationToken.None);
                    i.Value.Status = WorkItemStatus.eSubmitted;
                }

                // The callback returns true once every item of this batch is final, which makes
                // StartReceivingAsync close the socket and end its loop.
                Task receiving = StartReceivingAsync(client, (string conversationId, WorkItemStatus status, string res) =>
                {
                    Logger.Log($"{DateTime.Now}: recieve res-{res}\n");
                    if (WorkItemQueue.TryGetValue(conversationId, out DasWorkItem dwi))
                    {
                        if (dwi != null)
                            dwi.Status = status;
                    }
                    else
                    {
                        // An id no longer in the queue, for example after Cancel removed it, is
                        // dropped from the batch so the completion check does not wait on it.
                        notSubmittedWorkItems.RemoveAll(i => i.Key == conversationId);
                    }

                    if (Notifier != null)
                        foreach (NotifyWorkItemDelegate i in Notifier.GetInvocationList())
                        {
                            // Each subscriber gets the conversation id, the mapped status and the
                            // raw message text.
                            i(conversationId, status, res);
                        }
                    // Final means eSuccess, eFailedInstructions or eCancelled; with two items, one
                    // eSuccess and one ePending, completed is false and reading continues.
                    bool completed = notSubmittedWorkItems.All(i => i.Value.Status == WorkItemStatus.eSuccess || i.Value.Status == WorkItemStatus.eFailedInstructions || i.Value.Status == WorkItemStatus.eCancelled);
                    if (completed)
                    {
                        // The whole batch leaves the queue at once, only when all its items are
                        // final.
                        notSubmittedWorkItems.ForEach(i => WorkItemQueue.TryRemove(i.Key, out _));
                    }
                    return completed;
                });
                try
                {
                    await receiving;
                }
                catch (WebSocketException)
                {
                    // Unfinished items of a lost connection go back to eNotSubmitted so the next
                    // tick retries them, launching the engine again if it has exited.
                    notSubmittedWorkItems.Where(i => !(i.Value.Status == WorkItemStatus.eSuccess || i.Value.Status == WorkItemStatus.eFailedInstructions || i.Value.Status == WorkItemStatus.eCancelled)).ToList().ForEach(i => i.Value.Status = WorkItemStatus.eNotSubmitted);
                    throw;
                }
            }
        }

        /// <summary>
        /// On Windows the engine root is the folder of the running executable. Elsewhere the
        /// executable's own name counts as one of three levels climbed before Contents/Helpers/ is
        /// added, so /Apps/X.app/Contents/MacOS/host becomes /Apps/X.app/Contents/Helpers/.
        /// </summary>
        private string GetEngineRootPath()
        {
            string rootPath = Process.GetCurrentProcess().MainModule.FileName;
            if (!IsWindowsOS())
            {
                Logger.Log($"{DateTime.Now}: rootpath-{rootPath}\n");
                rootPath = Path.GetFullPath(Path.Combine(rootPath, "../../..", "Contents/Helpers/"));
                Logger.Log($"{DateTime.Now}: enginepath-{rootPath}\n");
            }
            else
            {
                rootPath = Path.GetDirectoryName(@rootPath);
            }
            return rootPath;
        }

        /// <summary>
        /// Each single-quoted '{...}' segment on a line is turned into a JSON string: its double
        /// quotes are escaped and the single quotes become double quotes, so {"data":'{"x":1}'}
        /// becomes {"data":"{\"x\":1}"}. The parsed result then gets a headers object holding the
        /// API key, replacing any headers already there.
        /// </summary>
        private static string UpdateAuthentication(string ApiKey, string payload)
        {

            string content = payload;

            Regex replace = new Regex(@"'(?<param>{.+})'", RegexOptions.Multiline | RegexOptions.IgnoreCase | RegexOptions.Compiled);
            foreach (Match tm in replace.Matches(payload))
            {
                string param = tm.Groups["param"].Value;
                string updatedVal = param.Replace("\"", "\\\"");
                content = content.Replace("\'" + param + "\'", "\"" + updatedVal + "\"");
            }
            var node = JsonNode.Parse(content);
            node["headers"] = new JsonObject { ["Authorization"] = ApiKey };
            return node.ToJsonString();
        }

        /// <summary>
        /// The timer is started once and keeps running; ticks that find no eNotSubmitted items do
        /// nothing.
        /// </summary>
        public override void Submit(DasWorkItem wi)
        {
            Logger.Log($"{DateTime.Now} workitem: {wi.Payload}");
            WorkItemQueue.TryAdd(wi.ConversationId, wi);
            if (!WorkItemQueue.IsEmpty)
            {
                if (!ScheduleTimer.Enabled)
                {
                    ScheduleTimer.Start();
                }
            }
        }

        public override void Cancel(DasWorkItem wi)
        {
            try
            {
                // This message is sent as built, not passed through UpdateAuthentication; it
                // carries the API key itself and the item's JobId as data.
                string cancelWI = "{'headers' : {'Authorization':'" + ApiKey + "'},'conversationId':'" + wi.ConversationId + "', 'action':'CancelWorkItem', 'data':'" + wi.JobId + "'}";
                var buffer = new ArraySegment<byte>(Encoding.UTF8.GetBytes(cancelWI));
                Logger.Log("Cancel: " + wi.ConversationId + ", " + wi.JobId);
                lock (WSClientLock)
                {
                    // A socket that closed or failed is disposed and replaced, because a
                    // ClientWebSocket can connect only once; one still in State None is connected
                    // directly. Before any launch Url is null, so the Uri constructor throws and
                    // the cancel is only logged.
                    if (WSClient.State != WebSocketState.Open)
                    {
                        if (WSClient.State != WebSocketState.None)
                        {
                            WSClient.Dispose();
                            WSClient = new();
                        }
                        WSClient.ConnectAsync(new Uri(Url), CancellationToken.None).Wait();
                    }
                }
                WSClient.SendAsync(buffer, WebSocketMessageType.Text, true, CancellationToken.None).Wait();
                // The item leaves the queue only after the send completes; on any error it stays
                // queued and the error is logged.
                WorkItemQueue.TryRemove(wi.ConversationId, out _);
            }
            catch (Exception e)
            {
                Logger.Log($"{DateTime.Now}: cancel WorkItem error: {e}\n");
            }
        }

        public override void CancelWorkItem(string conversationId)
        {
            if (WorkItemQueue.TryGetValue(conversationId, out DasWorkItem dwi))
            {
                Cancel(dwi);
            }
        }

        public override void Notify(string conversationId, string res)
        {
            WorkItemQueue.TryGetValue(conversationId, out DasWorkItem dwi);
        }

        /// <summary>
        /// Reads messages until the server closes the socket or the updater reports the batch
        /// complete. Text fragments of up to 8192 bytes are joined until EndOfMessage, then parsed
        /// as JSON with conversationId, action and data fields.
        /// </summary>
        private static async Task StartReceivingAsync(ClientWebSocket client, Func<string, WorkItemStatus, string, bool> updater)
        {
            while (client.CloseStatus == null)
            {
                string? received_msg = null;
                WebSocketReceiveResult result;
                byte[] buffer = new byte[8192];
                result = await client.ReceiveAsync(new ArraySegment<byte>(buffer), CancellationToken.None);
                if (result.MessageType != WebSocketMessageType.Close)
                {
                    {
                        if (result.MessageType == WebSocketMessageType.Text)
                            received_msg += Encoding.UTF8.GetString(buffer, 0, result.Count);

                        while (!result.EndOfMessage)
                        {
                            result = await client.ReceiveAsync(new ArraySegment<byte>(buffer), CancellationToken.None);
                            if (result.MessageType == WebSocketMessageType.Text)
                            {
                                received_msg += Encoding.UTF8.GetString(buffer, 0, result.Count);
                            }
                        }
                        var jsonPayload = JsonNode.Parse(received_msg);
                        var conversationId = jsonPayload["conversationId"];
                        var action = jsonPayload["action"];
                        var data = jsonPayload["data"];
                        string cId = conversationId.GetValue<string>();
                        if (action.GetValue<string>() == "Status")
                        {
                            var status = data["status"].GetValue<string>();
                            // Any status string other than the four named below maps to
                            // eFailedInstructions.
                            WorkItemStatus workStatus = WorkItemStatus.eFailedInstructions;
                            if (status == "pending")
                            {
                                workStatus = WorkItemStatus.ePending;
                            }
                            else if (status == "success")
                            {
                                workStatus = WorkItemStatus.eSuccess;
                            }
                            else if (status == "failedInstructions")
                            {
                                workStatus = WorkItemStatus.eFailedInstructions;
                            }
                            else if (status == "cancelled")
                            {
                                workStatus = WorkItemStatus.eCancelled;
                            }
                            // Only Status messages can close the socket; the completion result of
                            // other actions is ignored.
                            if (updater(cId, workStatus, received_msg))
                            {
                                await client.CloseAsync(WebSocketCloseStatus.NormalClosure, "completed", CancellationToken.None);
                            }
                        }
                        else
                        {
                            switch (action.GetValue<string>())
                            {
                                case null:
                                    break;
                                case "OutputFileReady":
                                    updater(cId, WorkItemStatus.eOutputFileReady, received_msg);
                                    break;
                                case "OutputJsonReady":
                                    updater(cId, WorkItemStatus.eOutputJsonReady, received_msg);
                                    break;
                                default:
                                    // Every action other than the two output notices is reported
                                    // as eInprogress.
                                    updater(cId, WorkItemStatus.eInprogress, received_msg);
                                    break;
                            }
                        }

                    }
                    received_msg = null;
                }
            }
        }
        /// <summary>
        /// Lazy's default mode builds the provider once even when first accessed from several
        /// threads.
        /// </summary>
        private static readonly Lazy<DasLocalServiceProvider> lazy = new Lazy<DasLocalServiceProvider>(() => new DasLocalServiceProvider());
    }
}
