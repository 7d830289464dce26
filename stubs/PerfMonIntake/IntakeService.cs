// Stand-in for the performance intake and error-report web services that part 022 calls. Intake:
// GET /Xperf/Args (the loggers of XperfArgs.json), GET /Home/IsNewerPluginAvailable?name=&version= and
// /Home/CheckPluginVersion (against Plugins.txt), the report form /Report/Create and /Home/Terms. Error
// reports (a bearer token required): POST /api/v1/cpr creates a report, PUT /api/v1/cpr/<id>/parts/<n>
// hands out an upload address for part n (PUT /upload/<id>/<n>?token=, answered with the part's MD5 as
// ETag), PUT /api/v1/cpr/<id>/complete joins the parts whose ETags match into payload.zip, and
// DELETE /api/v1/cpr/<id> removes the report.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using Newtonsoft.Json.Linq;

namespace PerfMonIntake
{
    internal class IntakeService
    {
        private const long MaxFileSize = 100L * 1024 * 1024;
        private const long PartSize = 64 * 1024;
        private const int MaxParts = 10000;

        private readonly string data;
        private readonly int port;
        private readonly Dictionary<string, string> uploadTokens = new Dictionary<string, string>();

        public IntakeService(string data, int port)
        {
            this.data = data;
            this.port = port;
        }

        public void Next(IAsyncResult result)
        {
            var listener = (HttpListener)result.AsyncState;
            HttpListenerContext context;
            try
            {
                context = listener.EndGetContext(result);
                listener.BeginGetContext(Next, listener);
            }
            catch (Exception)
            {
                return;
            }
            var request = context.Request;
            var content = new MemoryStream();
            request.InputStream.CopyTo(content);
            int status;
            string answer;
            lock (this)
            {
                try
                {
                    status = Handle(request, content.ToArray(), context.Response, out answer);
                }
                catch (Exception e)
                {
                    status = 400;
                    answer = JsonError(e.Message);
                }
            }
            Console.WriteLine("{0} {1} -> {2}", request.HttpMethod, request.Url.PathAndQuery, status);
            var bytes = Encoding.UTF8.GetBytes(answer);
            context.Response.StatusCode = status;
            context.Response.KeepAlive = false;
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        private int Handle(HttpListenerRequest request, byte[] content, HttpListenerResponse response, out string answer)
        {
            var path = request.Url.AbsolutePath.TrimEnd('/').Split('/').Skip(1).ToArray();
            string route = request.HttpMethod + " " + string.Join("/", path.Take(3));
            response.ContentType = "application/json";
            answer = "";
            switch (route)
            {
                case "GET Xperf/Args":
                    answer = File.ReadAllText(Path.Combine(data, "XperfArgs.json"));
                    return 200;
                case "GET Home/IsNewerPluginAvailable":
                    return NewerPlugin(request.QueryString["name"], request.QueryString["version"], out answer);
                case "GET Home/CheckPluginVersion":
                    response.ContentType = "text/html";
                    NewerPlugin(request.QueryString["name"], request.QueryString["version"], out answer);
                    var model = JObject.Parse(answer)["Model"];
                    answer = string.Format(Page, "Newer version", model.Type == JTokenType.Null ? "<p>No such plug-in.</p>"
                        : string.Format("<p>{0} {1} is available: <a href=\"/{2}\">{2}</a></p>", model["Name"], model["CurrentVersion"], model["Installer"]));
                    return 200;
                case "GET Home/Terms":
                    response.ContentType = "text/html";
                    answer = string.Format(Page, "Terms", "<p>The trace and the answers of the form are sent to the product's makers to study its performance.</p>");
                    return 200;
                case "GET Report/Create":
                    response.ContentType = "text/html";
                    answer = string.Format(Page, "Performance feedback", ReportForm);
                    return 200;
            }
            if (request.HttpMethod == "PUT" && path.Length > 0 && path[0] == "upload")
            {
                return UploadPart(path, request.QueryString["token"], content, response, out answer);
            }
            if (path.Length < 3 || path[0] != "api" || path[1] != "v1" || path[2] != "cpr")
            {
                answer = JsonError("not found");
                return 404;
            }
            var authorization = request.Headers["Authorization"] ?? "";
            if (!authorization.StartsWith("Bearer ", StringComparison.Ordinal) || authorization.Trim() == "Bearer")
            {
                answer = JsonError("a bearer token is required");
                return 401;
            }
            var report = path.Length > 3 ? Path.Combine(data, "reports", Path.GetFileName(path[3])) : null;
            if (report != null && !Directory.Exists(report))
            {
                answer = JsonError("no report " + path[3]);
                return 404;
            }
            var json = content.Length == 0 ? new JObject() : JObject.Parse(Encoding.UTF8.GetString(content));
            switch (request.HttpMethod + " " + path.Length + " " + (path.Length > 4 ? path[4] : ""))
            {
                case "POST 3 ":
                    return CreateReport(json, out answer);
                case "PUT 6 parts":
                    return PartAddress(path[3], int.Parse(path[5]), (long)json["part_size"], out answer);
                case "PUT 5 complete":
                    return Complete(report, (JArray)json["parts"], out answer);
                case "DELETE 4 ":
                    Directory.Delete(report, true);
                    answer = "{}";
                    return 200;
            }
            answer = JsonError("not found");
            return 404;
        }

        private int NewerPlugin(string name, string version, out string answer)
        {
            var newest = File.ReadAllLines(Path.Combine(data, "Plugins.txt"))
                .Where(line => !line.StartsWith("#", StringComparison.Ordinal))
                .Select(line => line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                .FirstOrDefault(fields => fields.Length == 3 && string.Equals(fields[0], name, StringComparison.OrdinalIgnoreCase));
            Version asked;
            if (!Version.TryParse(version ?? "", out asked))
            {
                answer = JsonError("version must be a version number");
                return 400;
            }
            var result = new JObject(new JProperty("Newer", newest != null && new Version(newest[1]) > asked));
            result["Model"] = newest == null ? null : new JObject(
                new JProperty("Name", newest[0]), new JProperty("CurrentVersion", newest[1]), new JProperty("Installer", newest[2]));
            answer = result.ToString();
            return 200;
        }

        private int CreateReport(JObject json, out string answer)
        {
            foreach (var field in new[] { "product_line", "release", "master", "build" })
            {
                if (string.IsNullOrEmpty((string)json[field]))
                {
                    answer = JsonError(field + " is required");
                    return 400;
                }
            }
            var id = Guid.NewGuid().ToString("N");
            var reports = Path.Combine(data, "reports");
            Directory.CreateDirectory(Path.Combine(reports, id));
            File.WriteAllText(Path.Combine(reports, id, "report.json"), json.ToString());
            answer = new JObject(new JProperty("data", new JObject(
                new JProperty("cpr_id", id),
                new JProperty("max_file_size_limit_bytes", MaxFileSize),
                new JProperty("min_part_file_size_limit_bytes", PartSize),
                new JProperty("max_part_number_limit_count", MaxParts),
                new JProperty("reference", "CPR-" + Directory.GetDirectories(reports).Length)))).ToString();
            return 200;
        }

        private int PartAddress(string id, int part, long size, out string answer)
        {
            if (part < 1 || part > MaxParts || size < 1 || size > PartSize)
            {
                answer = JsonError("part number or size out of range");
                return 400;
            }
            var token = Guid.NewGuid().ToString("N");
            uploadTokens[id + "/" + part] = token + " " + size;
            answer = new JObject(new JProperty("data", new JObject(
                new JProperty("presigned_url", string.Format("http://127.0.0.1:{0}/upload/{1}/{2}?token={3}", port, id, part, token)),
                new JProperty("expire_after_seconds", 900)))).ToString();
            return 200;
        }

        private int UploadPart(string[] path, string token, byte[] content, HttpListenerResponse response, out string answer)
        {
            string expected;
            answer = "";
            if (path.Length != 3 || !uploadTokens.TryGetValue(path[1] + "/" + path[2], out expected)
                || expected != token + " " + content.Length)
            {
                return 403;
            }
            uploadTokens.Remove(path[1] + "/" + path[2]);
            File.WriteAllBytes(Path.Combine(data, "reports", Path.GetFileName(path[1]), "part" + int.Parse(path[2])), content);
            response.AddHeader("ETag", Etag(content));
            return 200;
        }

        private int Complete(string report, JArray parts, out string answer)
        {
            using (var payload = new MemoryStream())
            {
                for (int k = 0; k < parts.Count; k++)
                {
                    var file = Path.Combine(report, "part" + (k + 1));
                    if ((int)parts[k]["part_number"] != k + 1 || !File.Exists(file)
                        || (string)parts[k]["etag"] != Etag(File.ReadAllBytes(file)).Trim('"'))
                    {
                        answer = JsonError("part " + (k + 1) + " is missing or its etag differs");
                        return 400;
                    }
                    var bytes = File.ReadAllBytes(file);
                    payload.Write(bytes, 0, bytes.Length);
                }
                File.WriteAllBytes(Path.Combine(report, "payload.zip"), payload.ToArray());
            }
            foreach (var part in Directory.GetFiles(report, "part*"))
            {
                File.Delete(part);
            }
            answer = new JObject(new JProperty("data", new JObject(new JProperty("payload_download_url",
                string.Format("http://127.0.0.1:{0}/reports/{1}/payload.zip", port, Path.GetFileName(report)))))).ToString();
            return 200;
        }

        private static string Etag(byte[] content)
        {
            using (var md5 = MD5.Create())
            {
                return "\"" + BitConverter.ToString(md5.ComputeHash(content)).Replace("-", "").ToLowerInvariant() + "\"";
            }
        }

        private static string JsonError(string message)
        {
            return new JObject(new JProperty("error", message)).ToString();
        }

        private const string Page = "<!DOCTYPE html><html><head><title>{0}</title></head><body><h1>{0}</h1>{1}</body></html>";

        private const string ReportForm =
            "<p>Tell us about the slowness you saw; the trace goes with your answers (<a href=\"#\" onclick=\"window.external.ShowTermsPopup()\">terms</a>).</p>" +
            "<p>Title <input id=\"Title\"> <label><input type=\"checkbox\" id=\"Reproducible\"> Reproducible</label></p>" +
            "<p>Description <textarea id=\"Description\"></textarea></p>" +
            "<p>Nature <label><input type=\"checkbox\" id=\"NatureSlow\">slow</label> <label><input type=\"checkbox\" id=\"NatureLaggy\">laggy</label>" +
            " <label><input type=\"checkbox\" id=\"NatureJumpy\">jumpy</label> other <input id=\"NatureOther\"></p>" +
            "<p>Frequency <label><input type=\"radio\" name=\"Frequency\" value=\"0\">first time</label> <label><input type=\"radio\" name=\"Frequency\" value=\"1\">occasionally</label>" +
            " <label><input type=\"radio\" name=\"Frequency\" value=\"2\">mostly</label> <label><input type=\"radio\" name=\"Frequency\" value=\"3\">every time</label></p>" +
            "<p>Regression <label><input type=\"radio\" name=\"Regression\" value=\"0\">don't know</label> <label><input type=\"radio\" name=\"Regression\" value=\"1\">new</label>" +
            " <label><input type=\"radio\" name=\"Regression\" value=\"2\">better since</label> <input id=\"ReleaseBetter\" size=\"6\">" +
            " <label><input type=\"radio\" name=\"Regression\" value=\"3\">worse since</label> <input id=\"ReleaseWorse\" size=\"6\">" +
            " <label><input type=\"radio\" name=\"Regression\" value=\"4\">never used an earlier release</label></p>" +
            "<p>Affects <label><input type=\"checkbox\" id=\"AffectUnusable\">unusable</label> <label><input type=\"checkbox\" id=\"AffectSpeed\">speed</label>" +
            " <label><input type=\"checkbox\" id=\"AffectFeature\">a feature</label> <label><input type=\"checkbox\" id=\"AffectFeel\">feel</label></p>" +
            "<p>Workaround <input id=\"Workaround\"> Drawing <input id=\"DrawingDescription\"> Factors <input id=\"ContributingFactors\"></p>" +
            "<p><button onclick=\"window.external.UrsaPlusClient('');window.external.Close()\">Submit</button>" +
            " <button onclick=\"window.external.Cancel()\">Cancel</button></p>";
    }
}
