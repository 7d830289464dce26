// Stand-in for the local automation engine: one client connection. It takes PostWorkItem and
// CancelWorkItem messages and answers on the connection that posted the work item: Status (pending with
// the job id, then success, failedInstructions, failedLimitProcessingTime or cancelled), OutputFileReady and
// OutputJsonReady.
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using WebSocketSharp;
using WebSocketSharp.Server;

namespace DasLocal
{
    /// <summary>
    /// Runs one WebSocket client of the local engine. Each message is parsed as JSON and refused
    /// unless headers.Authorization equals Program.ApiKey. PostWorkItem stores a Job in the
    /// process-wide s_Jobs table, answers "pending" and starts Run on the thread pool. Run waits
    /// Program.RunTime, cut short by a cancel or by the smaller of JobTimeout and
    /// LimitProcessingTimeSec, then reads the "get" inputs, writes the "put" outputs and sends a
    /// final Status. CancelWorkItem finds a job by its id, or by conversation when no id is given.
    /// Program.Touch counts open connections and running jobs, which keeps the process from idling
    /// out.
    /// </summary>
    class Connection : WebSocketBehavior
    {
        class Job
        {
            public string Id, ConversationId;
            public readonly CancellationTokenSource Cancel = new CancellationTokenSource();
            public bool Cancelled;
        }

        static readonly ConcurrentDictionary<string, Job> s_Jobs = new ConcurrentDictionary<string, Job>();

        protected override void OnOpen() => Program.Touch(1);
        protected override void OnClose(CloseEventArgs e) => Program.Touch(-1);

        void Reply(string conversationId, string action, JObject data)
        {
            try { Send(new JObject { ["conversationId"] = conversationId, ["action"] = action, ["data"] = data }.ToString(Formatting.None)); }
            catch (Exception e) { Console.WriteLine($"{conversationId}: the client is gone ({e.Message})"); }
        }

        void Status(string conversationId, string id, string status, string message = null)
        {
            var data = new JObject { ["status"] = status, ["id"] = id };
            if (message != null)
                data["message"] = message;
            Console.WriteLine($"{conversationId} {id}: {status} {message}");
            Reply(conversationId, "Status", data);
        }

        protected override void OnMessage(MessageEventArgs e)
        {
            // The client's cancel message quotes with ' : read leniently.
            JObject message = JObject.Parse(e.Data);
            string conversationId = (string)message["conversationId"];
            string action = (string)message["action"];
            if ((string)message["headers"]?["Authorization"] != Program.ApiKey)
                Status(conversationId, null, "failedInstructions", "the API key is wrong");
            else if (action == "CancelWorkItem")
            {
                string id = (string)message["data"];
                Job job = s_Jobs.Values.FirstOrDefault(j => j.Id == id || (string.IsNullOrEmpty(id) && j.ConversationId == conversationId));
                if (job != null)
                {
                    job.Cancelled = true;
                    job.Cancel.Cancel();
                }
            }
            else if (action == "PostWorkItem")
            {
                var job = new Job { Id = Guid.NewGuid().ToString("N"), ConversationId = conversationId };
                s_Jobs[job.Id] = job;
                Program.Touch(1);
                Status(conversationId, job.Id, "pending");
                Task.Run(() => Run(job, message["data"] as JObject ?? new JObject()));
            }
            else
                Status(conversationId, null, "failedInstructions", $"unknown action '{action}'");
        }

        void Run(Job job, JObject data)
        {
            TimeSpan limit = Program.JobTimeout;
            int seconds = (int?)data["LimitProcessingTimeSec"] ?? 0;
            if (seconds > 0 && TimeSpan.FromSeconds(seconds) < limit)
                limit = TimeSpan.FromSeconds(seconds);
            job.Cancel.CancelAfter(limit);
            try
            {
                Task.Delay(Program.RunTime, job.Cancel.Token).Wait();
                var arguments = (data["arguments"] as JObject)?.Properties().ToList() ?? new System.Collections.Generic.List<JProperty>();
                var inputs = new JObject();
                byte[] content = new byte[0];
                foreach (JProperty argument in arguments.Where(a => Verb(a) == "get"))
                {
                    string path = Location(argument);
                    if (!File.Exists(path))
                    {
                        Status(job.ConversationId, job.Id, "failedInstructions", $"input '{argument.Name}' not found: {path}");
                        return;
                    }
                    content = File.ReadAllBytes(path);
                    inputs[argument.Name] = content.Length;
                }
                foreach (JProperty argument in arguments.Where(a => Verb(a) == "put"))
                {
                    string path = Location(argument);
                    bool json = path.EndsWith(".json", StringComparison.OrdinalIgnoreCase);
                    // The engine's run leaves the input as it was: the file output is the last input.
                    if (json)
                        File.WriteAllText(path, new JObject { ["id"] = job.Id, ["activityId"] = data["activityId"], ["inputs"] = inputs }.ToString());
                    else
                        File.WriteAllBytes(path, content);
                    Reply(job.ConversationId, json ? "OutputJsonReady" : "OutputFileReady", new JObject { ["id"] = job.Id, ["name"] = argument.Name, ["url"] = path });
                }
                Status(job.ConversationId, job.Id, "success");
            }
            catch (Exception e) when (e is OperationCanceledException || e.InnerException is OperationCanceledException)
            {
                Status(job.ConversationId, job.Id, job.Cancelled ? "cancelled" : "failedLimitProcessingTime");
            }
            catch (Exception e)
            {
                Status(job.ConversationId, job.Id, "failedInstructions", e.Message);
            }
            finally
            {
                s_Jobs.TryRemove(job.Id, out _);
                Program.Touch(-1);
            }
        }

        /// <summary>An argument without a verb is an input.</summary>
        static string Verb(JProperty argument) => ((string)argument.Value["verb"] ?? "get").ToLowerInvariant();

        /// <summary>The argument's value (the key besides "verb"): a local path or a file URL.</summary>
        static string Location(JProperty argument)
        {
            string value = (string)((JObject)argument.Value).Properties().First(p => p.Name != "verb").Value;
            return Uri.TryCreate(value, UriKind.Absolute, out Uri uri) && uri.IsFile ? uri.LocalPath : value;
        }
    }
}
