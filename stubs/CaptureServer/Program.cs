// Stand-in for the central site's capture server that the remote synchronization agent (part 047)
// reaches through Galtarix.ACIClient.Client: an HTTP listener on 127.0.0.1 that keeps the central
// site's batches and batch classes in a data folder. Every request must carry the user and password
// (Basic); a wrong one is refused with 401.
//   POST batches/<id>        stores an uploaded batch (Batches/<id>.xml)
//   GET  batches/<id>/status 0 when the server holds the batch, 1 when not
//   GET  classes, classes/<name>            the batch classes (BatchClasses/*)
//   GET  download, download/<name>; DELETE download/<name>   batches waiting for the site (ToRemote/*)
//   POST volume              adds the reported number of batches to Volume.txt
//   GET  admin               the administration data (Admin.xml)
//   GET  primary             the primary site's address (Primary.txt; empty: this server)
//   GET  polling             the polling settings (PollingSettings.xml)
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace CaptureServer
{
	internal static class Program
	{
		private static string s_strData = "Data", s_strUser = "admin", s_strPassword = "StandIn#1";

		private static int Main(string[] astrArgs)
		{
			int nPort = 8090;
			for (int i = 0; i + 1 < astrArgs.Length; i += 2)
			{
				switch (astrArgs[i])
				{
					case "-port": nPort = int.Parse(astrArgs[i + 1]); break;
					case "-data": s_strData = astrArgs[i + 1]; break;
					case "-user": s_strUser = astrArgs[i + 1]; break;
					case "-password": s_strPassword = astrArgs[i + 1]; break;
					default: Console.Error.WriteLine("Usage: CaptureServer.exe [-port 8090] [-data DIR] [-user NAME] [-password PWD]"); return 2;
				}
			}
			using (HttpListener oListener = new HttpListener())
			{
				oListener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", nPort));
				oListener.Start();
				Console.WriteLine("Capture server on http://127.0.0.1:{0}/ with data in {1}; press Enter to stop.", nPort, Path.GetFullPath(s_strData));
				oListener.BeginGetContext(OnRequest, oListener);
				Console.ReadLine();
			}
			return 0;
		}

		private static void OnRequest(IAsyncResult oResult)
		{
			HttpListener oListener = (HttpListener)oResult.AsyncState;
			HttpListenerContext oContext;
			try
			{
				oContext = oListener.EndGetContext(oResult);
				oListener.BeginGetContext(OnRequest, oListener);
			}
			catch (Exception)
			{
				return;
			}
			lock (oListener)
			{
				HttpListenerResponse oResponse = oContext.Response;
				try
				{
					byte[] abyBody = Answer(oContext.Request, oResponse);
					Console.WriteLine("{0} {1} {2}", oContext.Request.HttpMethod, oContext.Request.Url.AbsolutePath, oResponse.StatusCode);
					oResponse.ContentLength64 = abyBody.Length;
					oResponse.OutputStream.Write(abyBody, 0, abyBody.Length);
				}
				catch (Exception ex)
				{
					Console.WriteLine("{0} {1}: {2}", oContext.Request.HttpMethod, oContext.Request.Url.AbsolutePath, ex.Message);
					oResponse.StatusCode = 500;
				}
				oResponse.Close();
			}
		}

		private static byte[] Answer(HttpListenerRequest oRequest, HttpListenerResponse oResponse)
		{
			string strAuth = oRequest.Headers["Authorization"] ?? string.Empty;
			if (strAuth != "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(s_strUser + ":" + s_strPassword)))
			{
				oResponse.StatusCode = 401;
				oResponse.AddHeader("WWW-Authenticate", "Basic realm=\"Capture server\"");
				return Encoding.UTF8.GetBytes("The user or password is wrong.");
			}
			string[] astrPath = oRequest.Url.AbsolutePath.Trim('/').Split('/').Select(Uri.UnescapeDataString).ToArray();
			if (astrPath.Any(s => s.Contains("..") || s.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0))
			{
				return NotFound(oResponse);
			}
			string strRoute = oRequest.HttpMethod + " " + astrPath[0] + (astrPath.Length > 1 ? "/" : string.Empty) + (astrPath.Length > 2 ? "/" + astrPath[2] : string.Empty);
			switch (strRoute)
			{
				case "POST batches/":
					File.WriteAllBytes(Path.Combine(Folder("Batches"), astrPath[1] + ".xml"), Body(oRequest));
					return Text("0");
				case "GET batches//status":
					return Text(File.Exists(Path.Combine(Folder("Batches"), astrPath[1] + ".xml")) ? "0" : "1");
				case "GET classes":
					return List("BatchClasses");
				case "GET classes/":
				case "GET download/":
					string strFile = Path.Combine(Folder(astrPath[0] == "classes" ? "BatchClasses" : "ToRemote"), astrPath[1]);
					return File.Exists(strFile) ? File.ReadAllBytes(strFile) : NotFound(oResponse);
				case "GET download":
					return List("ToRemote");
				case "DELETE download/":
					File.Delete(Path.Combine(Folder("ToRemote"), astrPath[1]));
					return Text(string.Empty);
				case "POST volume":
					string strVolume = Path.Combine(Folder(string.Empty), "Volume.txt");
					int nTotal = (File.Exists(strVolume) ? int.Parse(File.ReadAllText(strVolume)) : 0) + int.Parse(Encoding.UTF8.GetString(Body(oRequest)));
					File.WriteAllText(strVolume, nTotal.ToString());
					return Text(nTotal.ToString());
				case "GET admin":
					return Stored("Admin.xml", "<Admin />");
				case "GET primary":
					return Stored("Primary.txt", string.Empty);
				case "GET polling":
					return Stored("PollingSettings.xml", "<PollingSettings />");
			}
			return NotFound(oResponse);
		}

		private static string Folder(string strName)
		{
			string strPath = Path.Combine(s_strData, strName);
			Directory.CreateDirectory(strPath);
			return strPath;
		}

		private static byte[] Body(HttpListenerRequest oRequest)
		{
			using (MemoryStream oBuffer = new MemoryStream())
			{
				oRequest.InputStream.CopyTo(oBuffer);
				return oBuffer.ToArray();
			}
		}

		private static byte[] List(string strFolder)
		{
			return Text(string.Join("\n", Directory.GetFiles(Folder(strFolder)).Select(Path.GetFileName).OrderBy(s => s)));
		}

		private static byte[] Stored(string strFile, string strDefault)
		{
			string strPath = Path.Combine(Folder(string.Empty), strFile);
			return File.Exists(strPath) ? File.ReadAllBytes(strPath) : Text(strDefault);
		}

		private static byte[] Text(string strText)
		{
			return Encoding.UTF8.GetBytes(strText);
		}

		private static byte[] NotFound(HttpListenerResponse oResponse)
		{
			oResponse.StatusCode = 404;
			return Text("Not found.");
		}
	}
}
