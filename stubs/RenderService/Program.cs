// Stand-in for the online services that part 007 reaches (servers outside the project), on
// http://127.0.0.1:<port>/ (8090 by default) until Enter, each request printed on standard output:
//   GET  /render/storage?host=s3        a storage place for a scene: {"uploadSPDUrl", "finalSPDUrl"}
//   PUT  /storage/<name>                stores the scene file in <data>/storage (413 past --max-upload bytes)
//   POST /render.ashx                   starts the job's renderings (JSON): each gets an Id and Status Queued;
//                                       a scene whose FileUri names no stored file is refused (is_success F)
//   GET  /query/renderings?q=jobid=<ids> the renderings' states; each query moves a rendering one step on,
//                                       Processing until the --queries'th query, then Complete
//   GET  /render/cancel?id=<id>         cancels a rendering that is not complete
//   GET  /DataProxy.aspx?t=acad&ce=<0|1>&uid=<user>  keeps the user's e-mail notification setting
//   GET  /index.aspx?uid=<user>, /mygallery.aspx, /help.html   the gallery's pages
// The render, storage and query calls need a bearer token (401 without one). There is no renderer here:
// a completed rendering's result is a blank JPEG image, written to <data>/results/<user>/<ResultFileName>.
//   mono RenderService.exe [--port N] [--data DIR] [--queries N] [--max-upload BYTES]
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.Json.Nodes;
using System.Web;

namespace RenderService
{
    public static class Program
    {
        private sealed class Rendering
        {
            public JsonObject Request;
            public string User, Status = "Queued";
            public int Queries;
        }

        private static readonly Dictionary<Guid, Rendering> Renderings = new Dictionary<Guid, Rendering>();
        private static string data = "render-service";
        private static int queriesToComplete = 2;
        private static long maxUpload = 100L << 20;

        public static int Main(string[] args)
        {
            int port = 8090;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                else if (args[i] == "--data") data = args[i + 1];
                else if (args[i] == "--queries") queriesToComplete = int.Parse(args[i + 1]);
                else if (args[i] == "--max-upload") maxUpload = long.Parse(args[i + 1]);
                else
                {
                    Console.Error.WriteLine("usage: RenderService.exe [--port N] [--data DIR] [--queries N] [--max-upload BYTES]");
                    return 2;
                }
            }
            Directory.CreateDirectory(Path.Combine(data, "storage"));
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("Render service on http://127.0.0.1:" + port + "/, data in " + Path.GetFullPath(data));
            listener.BeginGetContext(OnRequest, listener);
            if (Console.ReadLine() == null)
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            listener.Stop();
            return 0;
        }

        private static void OnRequest(IAsyncResult result)
        {
            var listener = (HttpListener)result.AsyncState;
            HttpListenerContext context;
            try
            {
                context = listener.EndGetContext(result);
            }
            catch (Exception ex) when (ex is HttpListenerException || ex is ObjectDisposedException)
            {
                return;
            }
            listener.BeginGetContext(OnRequest, listener);
            lock (Renderings)
            {
                int status = 200;
                string body;
                try
                {
                    body = Answer(context.Request, ref status);
                }
                catch (Exception ex) when (ex is FormatException || ex is InvalidOperationException || ex is System.Text.Json.JsonException || ex is IOException)
                {
                    status = 400;
                    body = ex.Message;
                }
                Console.WriteLine(context.Request.HttpMethod + " " + context.Request.Url.PathAndQuery + " -> " + status);
                byte[] bytes = Encoding.UTF8.GetBytes(body);
                context.Response.StatusCode = status;
                context.Response.ContentType = body.StartsWith("<") ? "text/html" : "application/json";
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }

        private static string Answer(HttpListenerRequest request, ref int status)
        {
            string path = request.Url.AbsolutePath;
            var query = HttpUtility.ParseQueryString(request.Url.Query);
            string root = "http://127.0.0.1:" + request.Url.Port;
            // Only the "Bearer " prefix of the Authorization header is looked at here, so any
            // token passes. A server that takes bearer tokens validates the token itself and
            // answers 401 for a bad one.
            bool signed = (request.Headers["Authorization"] ?? "").StartsWith("Bearer ");
            if (!signed && (path.StartsWith("/render") || path.StartsWith("/query")))
            {
                status = 401;
                return "{\"error\":\"no token\"}";
            }
            if (request.HttpMethod == "GET" && path == "/render/storage")
            {
                string name = Guid.NewGuid().ToString("N") + ".spd";
                return new JsonObject { ["uploadSPDUrl"] = root + "/storage/" + name, ["finalSPDUrl"] = root + "/storage/" + name }.ToJsonString();
            }
            if (request.HttpMethod == "PUT" && path.StartsWith("/storage/"))
                return Store(request, Path.GetFileName(path), ref status);
            if (request.HttpMethod == "POST" && path == "/render.ashx")
                return Start(JsonNode.Parse(new StreamReader(request.InputStream).ReadToEnd()).AsObject());
            if (request.HttpMethod == "GET" && path == "/query/renderings")
                return Query((query["q"] ?? "").Replace("jobid=", "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
            if (request.HttpMethod == "GET" && path == "/render/cancel")
                return Cancel(query["id"]);
            if (request.HttpMethod == "GET" && path == "/DataProxy.aspx")
            {
                if (string.IsNullOrEmpty(query["uid"]) || (query["ce"] != "0" && query["ce"] != "1"))
                    throw new FormatException("uid and ce (0 or 1) are needed");
                Directory.CreateDirectory(Path.Combine(data, "notify"));
                File.WriteAllText(Path.Combine(data, "notify", Safe(query["uid"])), query["ce"]);
                return "OK";
            }
            if (request.HttpMethod == "GET" && (path == "/index.aspx" || path == "/mygallery.aspx" || path == "/help.html"))
                return Gallery(path == "/help.html" ? null : query["uid"]);
            status = 404;
            return "{\"error\":\"not found\"}";
        }

        private static string Store(HttpListenerRequest request, string name, ref int status)
        {
            var buffer = new MemoryStream();
            request.InputStream.CopyTo(buffer);
            if (buffer.Length > maxUpload)
            {
                status = 413;
                return "{\"error\":\"the file is larger than " + maxUpload + " bytes\"}";
            }
            File.WriteAllBytes(Path.Combine(data, "storage", Safe(name)), buffer.ToArray());
            return "";
        }

        private static string Start(JsonObject job)
        {
            string user = (string)job["UserInfo"]?["UserId"];
            var started = new JsonArray();
            foreach (JsonObject scene in (job["Scenes"] as JsonArray ?? new JsonArray()).OfType<JsonObject>())
            {
                string file = new Uri((string)scene["FileUri"] ?? "about:blank").AbsolutePath;
                if (!file.StartsWith("/storage/") || !File.Exists(Path.Combine(data, "storage", Safe(Path.GetFileName(file)))))
                    return new JsonObject { ["is_success"] = "F", ["error"] = "scene file not stored: " + (string)scene["FileUri"] }.ToJsonString();
                foreach (JsonObject rendering in (scene["Renderings"] as JsonArray ?? new JsonArray()).OfType<JsonObject>())
                {
                    Guid id = Guid.NewGuid();
                    var copy = JsonNode.Parse(rendering.ToJsonString()).AsObject();
                    copy["Id"] = id.ToString();
                    copy["Status"] = "Queued";
                    Renderings[id] = new Rendering { Request = copy, User = user };
                    started.Add(JsonNode.Parse(copy.ToJsonString()));
                    Console.WriteLine("  rendering " + id + " " + (string)copy["Name"]);
                }
            }
            return new JsonObject { ["is_success"] = "T", ["response"] = started }.ToJsonString();
        }

        private static string Query(string[] ids)
        {
            var found = new JsonArray();
            foreach (string text in ids)
            {
                if (!Guid.TryParse(text, out Guid id) || !Renderings.TryGetValue(id, out Rendering r))
                    continue;
                if (r.Status == "Queued" || r.Status == "Processing")
                {
                    r.Queries++;
                    r.Status = r.Queries >= queriesToComplete ? "Complete" : "Processing";
                    if (r.Status == "Complete")
                        WriteResult(r);
                }
                double progress = r.Status == "Complete" ? 100 : 100.0 * r.Queries / queriesToComplete;
                found.Add(new JsonObject
                {
                    ["JobInfo"] = new JsonObject { ["JobStatus"] = r.Status, ["JobID"] = id.ToString(), ["Progress"] = progress },
                    ["ImageParams"] = new JsonObject { ["ResultFileName"] = (string)r.Request["ResultFileName"] },
                    ["Render"] = new JsonObject { ["RenderCameraName"] = (string)r.Request["RenderCameraName"], ["RenderKernel"] = (string)r.Request["RenderKernel"] },
                });
            }
            return new JsonObject { ["count"] = found.Count, ["renderings"] = found }.ToJsonString();
        }

        private static string Cancel(string text)
        {
            if (!Guid.TryParse(text ?? "", out Guid id) || !Renderings.TryGetValue(id, out Rendering r) || r.Status == "Complete")
                return new JsonObject { ["is_success"] = "F", ["error"] = "no rendering to cancel: " + text }.ToJsonString();
            r.Status = "Canceled";
            return new JsonObject { ["is_success"] = "T" }.ToJsonString();
        }

        private static void WriteResult(Rendering r)
        {
            string folder = Path.Combine(data, "results", Safe(r.User ?? "anonymous"));
            Directory.CreateDirectory(folder);
            using (var image = new Bitmap(320, 240))
            {
                using (Graphics g = Graphics.FromImage(image))
                    g.Clear(Color.White);
                image.Save(Path.Combine(folder, Safe((string)r.Request["ResultFileName"] ?? "rendering.jpeg")), ImageFormat.Jpeg);
            }
        }

        private static string Gallery(string user)
        {
            var page = new StringBuilder("<html><body><h1>Render gallery" + (user == null ? "" : ": " + HttpUtility.HtmlEncode(user)) + "</h1><ul>");
            foreach (Rendering r in Renderings.Values.Where(r => user == null || r.User == user))
                page.Append("<li>" + HttpUtility.HtmlEncode((string)r.Request["Name"]) + ": " + r.Status + "</li>");
            page.Append("</ul>");
            string notify = user == null ? null : Path.Combine(data, "notify", Safe(user));
            if (notify != null && File.Exists(notify))
                page.Append("<p>E-mail when done: " + (File.ReadAllText(notify) == "1" ? "yes" : "no") + "</p>");
            return page.Append("</body></html>").ToString();
        }

        private static string Safe(string name) => string.Concat(name.Split(Path.GetInvalidFileNameChars().Concat(new[] { '/', '\\' }).ToArray()));
    }
}
