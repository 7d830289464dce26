/*
 * Waits in a separate process until the traced process asks for a stop or exits. It then stops the
 * trace loggers on a worker thread and, depending on the config flags, uploads the compressed
 * trace, turns the raw trace into an XML summary, or does both. Invoke drives the whole run: it
 * reads and deletes the config file, waits on a named event or the process handle, starts an
 * EtlProcessor thread, shows the browser form, and joins the thread before doing any further work.
 * The upload creates a report with a POST, sends the zip in parts through presigned URLs, and
 * completes the report with the collected ETags, or deletes the report when any step fails. The
 * waitDlg field is shared between Invoke and parseResultFile, which closes it after writing the
 * XML.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows;
using System.Threading;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Globalization;
using System.Xml;
using Newtonsoft.Json;
using Microsoft.Win32.SafeHandles;
using PerfMonAgent.DataContract;
using PerfMonAgent.Utility;
using System.Security.AccessControl;

#pragma warning disable

namespace PerfMonAgent.Command
{
  internal class Monitor : ICommand
  {
    /// <summary>
    /// Created in Invoke on the send path, or on the analyze path when the marker file exists;
    /// otherwise it stays null, so the closing sites outside the send path check for null first.
    /// </summary>
    PleaseWait waitDlg;
    /// <summary>
    /// Writes the XML summary. Per-file IO times above 0.1 are listed as CDATA, TotalTime is
    /// EtlParser.duration divided by 1000, FileIOTime is the sum of the listed times capped at
    /// TotalTime, and a RegenResults section is added only when a regen entry exists with regenTime
    /// above 100.
    /// </summary>
    void parseResultFile(string etlFileName, string resultFile)
    {
      EtlParser.RegenEntry regenEntry;
      var timeSpans = EtlParser.ParseEtlFile(etlFileName, out regenEntry);
      // duration is read from the static EtlParser state after the parse call, so it reflects the
      // file just parsed.
      var totalTime = EtlParser.duration / 1000.0;

      XmlWriterSettings xws = new XmlWriterSettings();

      // configures the xml writer. Omit xml declaration so that AutoCAD could load the xml string.
      // AutoCAD supports xml declaration but it is not used so omit it to save some space.
      xws.Indent = false;
      xws.OmitXmlDeclaration = true;
      xws.Encoding = Encoding.UTF8;

      // A fixed en-US culture makes the "N" formats use '.' for decimals and ',' for groups,
      // whatever the user's locale; the group commas are then stripped. For example, 1234.567 with
      // N2 gives "1,234.57" and is written as "1234.57".
      CultureInfo ci = CultureInfo.CreateSpecificCulture("en-US");

      using (XmlWriter xw = XmlWriter.Create(resultFile, xws))
      {
        xw.WriteStartDocument();
        xw.WriteStartElement("PerfAnalyzerResults");
        xw.WriteStartElement("FileIO");
        double totalIOTime = 0;
        foreach (var el in timeSpans)
        {
          var v = el.Value;
          // Entries of 0.1 or less are left out of both the list and the IO total.
          if (v > 0.1)
          {
            totalIOTime += v;
            xw.WriteStartElement("FileIOItem");
            xw.WriteStartElement("FileName");
            xw.WriteCData(el.Key);
            xw.WriteEndElement();
            xw.WriteStartElement("IOTime");
            xw.WriteCData(v.ToString("N2", ci).Replace(",", ""));
            xw.WriteEndElement();
            xw.WriteEndElement();
          }
        }
        xw.WriteEndElement();
        // The per-file sum can exceed the overall duration, so it is capped. For example, a
        // totalTime of 12.5 with an IO sum of 14.2 writes FileIOTime 12.5.
        if (totalIOTime > totalTime)
        {
          totalIOTime = totalTime;
        }
        xw.WriteStartElement("TotalTime");
        xw.WriteCData(totalTime.ToString("N0", ci).Replace(",", "")); // do not display ms since etl trace misses the last portion which could be rather long
        xw.WriteEndElement();

        xw.WriteStartElement("FileIOTime");
        xw.WriteCData(totalIOTime.ToString("N1", ci).Replace(",", ""));
        xw.WriteEndElement();

        // regeneration
        if (regenEntry != null && regenEntry.regenTime > 100)
        {
          // The regen content is written by regenEntry itself, using the same culture as the other
          // numbers.
          xw.WriteStartElement("RegenResults");
          regenEntry.ToXML(xw, ci);
          xw.WriteEndElement();
        }

        xw.WriteEndElement(); // results
        xw.Flush();
        xw.Close();
      }

      // close the waiting dialog here if it is still open
      if (waitDlg != null)
      {
        waitDlg.Close();
      }
    }
    /// <summary>
    /// XML analysis output is produced only if a file named _acperf_res.tmp sits in the result
    /// file's directory. Invoke checks this both before showing the wait dialog and before parsing.
    /// </summary>
    bool doParseResults(string resultFile)
    {
      var resultFileDir = Path.GetDirectoryName(resultFile);
      return File.Exists(Path.Combine(resultFileDir, "_acperf_res.tmp"));
    }
    /// <summary>
    /// Data of the report-creation response, deserialized by Newtonsoft with property names
    /// matching the JSON keys. The size limits decide whether the zip may be sent and how it is
    /// split into parts.
    /// </summary>
    private class CPRData
    {
      public string cpr_id { get; set; }
      public long max_file_size_limit_bytes { get; set; }
      public long min_part_file_size_limit_bytes { get; set; }
      public long max_part_number_limit_count { get; set; }
      public string reference { get; set; }
    }
    /// <summary>
    /// Envelope matching the response's "data" object. The constructor creates data up front so
    /// Invoke can set cpr_id to "" before any response arrives.
    /// </summary>
    private class CreateCPR
    {
      public CreateCPR() { data = new CPRData(); }
      public CPRData data { get; set; }
    }

    /// <summary>
    /// Data of the response to a part-URL request; only presigned_url is used.
    /// </summary>
    private class CPRData2
    {
      public string presigned_url { get; set; }
      public long expire_after_seconds { get; set; }
    }
    private class CreateUploadUrl
    {
      public CreateUploadUrl() { data = new CPRData2(); }
      public CPRData2 data { get; set; }
    }
    /// <summary>
    /// One uploaded part: its one-based number and the ETag returned for it, both sent in the
    /// completion request.
    /// </summary>
    private class Etag
    {
      // one-based part number
      public int partNumber;
      public string etag;
    }
    private class CPRData3
    {
      public string payload_download_url { get; set; }
    }
    private class CPRFileDownloadData
    {
      private CPRFileDownloadData()
      {
        data = new CPRData3();
      }
      public CPRData3 data { get; set; }
    }
    /// <summary>
    /// Builds the URL from the configured host and base API path, appending the optional sub-path,
    /// and sends the JSON body with a bearer token. GetResponse throws on error statuses, so every
    /// failure is reported and turned into a null return, which callers treat as failure.
    /// </summary>
    private HttpWebResponse SendToCER(string apiPathParameter, string httpMethod, string parameters, string authorizationToken)
    {
      try
      {
        UriBuilder ubr = new UriBuilder(Properties.Settings.Default.CERHost);
        var apiPath = Properties.Settings.Default.CERApiPath;

        if (apiPathParameter != null)
        {
          // For example, with apiPathParameter "X/parts/2" the request path becomes the base path
          // followed by "/X/parts/2".
          apiPath += "/" + apiPathParameter;
        }
        ubr.Path = apiPath;

        // Sets the process-wide protocol to TLS 1.2 before each request.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

        // Create a request for the URL.         
        HttpWebRequest request = WebRequest.Create(ubr.Uri) as HttpWebRequest;

        request.Method = httpMethod;
        request.ContentType = "application/json";
        request.Headers.Add(HttpRequestHeader.Authorization, "Bearer " + authorizationToken);

        // The JSON body is sent as UTF-8 so non-ASCII characters are preserved.
        byte[] body = new UTF8Encoding(false).GetBytes(parameters);
        // ContentLength is the UTF-8 byte count rather than the string length, because a non-ASCII
        // character takes more than one byte.
        request.ContentLength = body.Length;
        Stream newStream = request.GetRequestStream();
        newStream.Write(body, 0, body.Length);
        newStream.Close();

        // Get the response.
        return request.GetResponse() as HttpWebResponse;
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
      }
      return null;
    }

    /// <summary>
    /// Asks for an upload URL for one part with a PUT to "{cpr_id}/parts/{partNum}" and a part_size
    /// body; for example cpr_id "X", part 3 and size 1000 send {"part_size": 1000} to "X/parts/3".
    /// An empty return string signals failure to Invoke.
    /// </summary>
    private string GeneratePresignedUrl(string cpr_id, long partNum, long partSize, string token)
    {
      try
      {
        string apiPathParameter = cpr_id + "/parts/" + partNum.ToString();
        string dataToPost = "{\"part_size\": " + partSize.ToString() + "}";

        var response = SendToCER(apiPathParameter, "PUT", dataToPost, token);
        if (response == null)
        {
          return "";
        }
        var responseStream = new StreamReader(response.GetResponseStream());
        string responseString = responseStream.ReadToEnd();
        var createUploadUrl = JsonConvert.DeserializeObject<CreateUploadUrl>(responseString);
        return createUploadUrl.data.presigned_url;
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
      }
      return "";
    }

    /// <summary>
    /// PUTs only the first length bytes of buffer straight to the presigned URL, without the bearer
    /// token. Because the buffer is reused, only those bytes belong to this part. Returns the ETag
    /// header on 200 and "" otherwise or on an exception.
    /// </summary>
    private string UploadPartData(string awsUrl, byte[] buffer, int length)
    {
      try
      {
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

        // Create a request for the URL.         
        HttpWebRequest request = WebRequest.Create(awsUrl) as HttpWebRequest;

        request.Method = "PUT";
        request.ContentType = "multipart/form-data";
        request.ContentLength = length;
        Stream newStream = request.GetRequestStream();
        newStream.Write(buffer, 0, length);
        newStream.Close();

        // Get the response.
        var response = request.GetResponse() as HttpWebResponse;
        if (response.StatusCode != HttpStatusCode.OK)
        {
          return "";
        }
        return response.GetResponseHeader("ETag");
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
      }
      return "";
    }

    /// <summary>
    /// Completes the report with one etag/part_number object per entry, in list order, with commas
    /// between entries but not after the last. Returns true only on a 200 response.
    /// </summary>
    private bool CompleteUploadRequest(string cpr_id, List<Etag> parts, string token)
    {
      try
      {
        string apiPathParameter = cpr_id + "/complete";
        string dataToPost = "{ \"parts\": [";
        for (int k = 0; k < parts.Count; ++k)
        {
          dataToPost += "{ \"etag\": ";
          dataToPost += parts[k].etag;
          dataToPost += ", \"part_number\": ";
          dataToPost += parts[k].partNumber.ToString();
          dataToPost += "}";
          if (k != parts.Count - 1)
          {
            dataToPost += ",";
          }
        }
        dataToPost += "], \"info\": \"upload success\" }";
        var response = SendToCER(apiPathParameter, "PUT", dataToPost, token);
        return response != null && response.StatusCode == HttpStatusCode.OK;
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
      }
      return false;
    }

    /// <summary>
    /// Removes a created report with a DELETE request; the result is ignored, since this runs only
    /// on the failure and cancel paths.
    /// </summary>
    private void DeleteCprReport(string cpr_id, string token)
    {
      try
      {
        string apiPathParameter = cpr_id;
        string dataToPost = "{ \"info\": \"abort on user cancel\" }";
        SendToCER(apiPathParameter, "DELETE", dataToPost, token);
      }
      catch (Exception)
      {
      }
    }

    /// <summary>
    /// Runs on the worker thread started by Invoke. The static wasCanceled flag is shared with
    /// CancelRecording, and the constructor clears it so each run starts uncanceled. An empty
    /// compressedFileName means analyze-only: the raw trace is kept for parsing instead of being
    /// zipped and deleted.
    /// </summary>
    public class EtlProcessor
    {
      string CompressedFileName;
      string EtlFileName;
      public static bool wasCanceled = false;
      public EtlProcessor(string etlFileName, string compressedFileName)
      {
        CompressedFileName = compressedFileName;
        EtlFileName = etlFileName;
        wasCanceled = false;
      }

      public void DoProcessEtlFiles(Object data)
      {
        XPerf.StopRegisteredLoggers((Config)data, EtlFileName, 600000);
        if (CompressedFileName != "")
        {
          // The zip is skipped only if cancellation was flagged before this check; the raw trace
          // is still deleted either way.
          if (!wasCanceled)
          {
            CompressFile(EtlFileName, CompressedFileName);
          }
          File.Delete(EtlFileName);
        }
      }
    }

    /// <summary>
    /// Sets the cancel flag and then joins the worker, so the loggers have stopped before the zip
    /// is removed. A zip is deleted only when its name was generated here, not when the user
    /// supplied the log file name.
    /// </summary>
    void CancelRecording(ref Thread processorThread, bool bFileNameSpecified, string compressedFileName)
    {
      EtlProcessor.wasCanceled = true;
      processorThread.Join();
      if (!bFileNameSpecified)
      {
        try
        {
          Logging.TraceMessage("Monitor is deleting file " + compressedFileName);
          File.Delete(compressedFileName);
        }
        catch (Exception e)
        {
          Logging.ReportException(e);
        }
      }
    }
    /// <summary>
    /// Returns 1 when the config, the process or the setup is missing or fails, and 0 otherwise,
    /// including cancel, timeout and failed uploads.
    /// </summary>
    public virtual int Invoke(Dictionary<int, object> args)
    {
      string configFile = null;
      try
      {
        // The config path is expected at key 2; a missing key or a wrong type throws, is logged,
        // and leaves configFile null.
        configFile = (string)args[2];
      }
      catch (Exception e)
      {
        Logging.ReportException(e);
      }
      if (configFile == null)
      {
        return 1;
      }
      Config config = ReadConfig(configFile);
      if (config == null)
      {
        return 1;
      }

      var bFileNameSpecified = false;
      string etlFileName = null;
      // Without a merged log name, the trace goes to a random temp name, with an .etl extension on
      // the analyze path; a supplied name is kept after the run.
      if (config.MergedLogFileName == null)
      {
        etlFileName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        if (config.AnalyzeOnly)
        {
          etlFileName = Path.ChangeExtension(etlFileName, ".etl");
        }
      }
      else
      {
        etlFileName = config.MergedLogFileName;
        bFileNameSpecified = true;
      }

      // For example, "trace.etl" gives the zip path "trace.etl.zip".
      string compressedFileName = etlFileName + ".zip";

      System.Diagnostics.Process mainProcess = null;
      try
      {
        // GetProcessById throws ArgumentException when no process has that id, which leaves
        // mainProcess null.
        mainProcess = System.Diagnostics.Process.GetProcessById(config.ProcessId);
      }
      catch (ArgumentException)
      {
      }
      if (mainProcess == null)
      {
        Logging.TraceMessage("Monitor, main process not found, exiting monitor");
        return 1;
      }
      // ownsHandle is false, so the Process object keeps ownership of the handle. Swapping it into
      // a ManualResetEvent lets WaitAny wake when the process exits.
      SafeWaitHandle handle = new SafeWaitHandle(mainProcess.Handle, false);
      ManualResetEvent mainProcessHandle = new ManualResetEvent(false);
      mainProcessHandle.SafeWaitHandle = handle;

      // The same name the Stop command signals, for example "AcPerfMonAgent1234" for process id
      // 1234.
      var monitorEventName = string.Format("AcPerfMonAgent{0}", config.ProcessId);
      // Don't own the signal.
      var monitorSignaled = new EventWaitHandle(false, EventResetMode.ManualReset, monitorEventName);

      bool monitorSignalReceived = false;
      Thread processorThread = null;
      try
      {
        Logging.TraceMessage("Monitor is waiting for signal or for main process to exit");
        // Order matters: WaitAny returns 0 only for the stop event; 1 means the process exited,
        // and WaitTimeout means the timeout elapsed.
        WaitHandle[] waitHandles = new WaitHandle[]
        {
          (WaitHandle)monitorSignaled,
          (WaitHandle) mainProcessHandle
        };
        int timeout = Properties.Settings.Default.MonitorTimeout;
        if (config.AnalyzeOnly)
        {
          // Analyze-only runs wait twelve times the configured timeout.
          timeout *= 12;
        }
        // Stop also leaves a file of the event's name in the temp folder, since Mono's named events
        // stay inside their own process.
        var stopFile = Path.Combine(Path.GetTempPath(), monitorEventName);
        // Polls for the stop file immediately and then every 500 ms; disposing the timer ends the
        // polling once the wait returns.
        using (new System.Threading.Timer(state => { if (File.Exists(stopFile)) monitorSignaled.Set(); }, null, 0, 500))
        {
          monitorSignalReceived = WaitHandle.WaitAny(waitHandles, timeout) == 0;
        }
        // Removing the stop file keeps a later run for the same process id from stopping at once.
        File.Delete(stopFile);

        // The loggers are stopped in every outcome, whether by signal, process exit or timeout.
        var processor =
          new EtlProcessor(etlFileName, config.AnalyzeOnly ? "" : compressedFileName);
        processorThread =
          new Thread(new ParameterizedThreadStart(processor.DoProcessEtlFiles));
        processorThread.Start(config);
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
        return 1;
      }

      // The non-cancelable wait dialog appears only if XML analysis will actually run.
      if (config.AnalyzeOnly && doParseResults(config.ResultFile))
      {
        waitDlg = new PleaseWait(false);
        waitDlg.Show();
      }

      var browserForm = (BrowserForm)null;
      var createReport = new CreateCPR();
      // An empty id means no report exists yet; it is checked before uploading and before
      // deleting.
      createReport.data.cpr_id = "";
      if (!config.DoNotSend)
      {
        Logging.TraceMessage("Monitor is showing form");

        System.Windows.Forms.Application.EnableVisualStyles();
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);

        // Only an explicit stop signal offers the form; a process exit or timeout discards the
        // recording.
        if (monitorSignalReceived)
        {
          browserForm = new BrowserForm(
            config.UserId, config.Vernum, config.Authentication);
          browserForm.Shown += new EventHandler(BrowserForm_Shown);
          System.Windows.Forms.Application.Run(browserForm);
          // A canceled form discards the recording and returns without uploading or analyzing.
          if (browserForm.canceled)
          {
            CancelRecording(ref processorThread, bFileNameSpecified, compressedFileName);
            return 0;
          }
        }
        else
        {
          CancelRecording(ref processorThread, bFileNameSpecified, compressedFileName);
          return 0;
        }

        // Shown before the join so progress is visible while the zip is written.
        waitDlg = new PleaseWait(true);
        waitDlg.Show();
        waitDlg.SetInfoText(LocalResources.CompressFiles);
      }

      // Joining ensures the zip is complete before upload and the trace is stopped before parsing.
      processorThread.Join();

      if (!config.DoNotSend)
      {
        try
        {
          var upiData = new UPIData(config.UPIData);
          if (upiData.Productline.Length == 0 ||
            upiData.Release.Length == 0 ||
            upiData.Master.Length == 0 ||
            upiData.Build.Length == 0)
          {
            Logging.TraceMessage("Incomplete or missing UPI product data.");
            // From here on monitorSignalReceived serves as the overall success flag; false leads
            // to the error message and to deleting the report.
            monitorSignalReceived = false;
          }
          else
          {
            // browserForm is always set here, because this point is reached only after the form
            // ran without being canceled.
            string post = "{\"product_line\": \"";
            post += upiData.Productline;
            post += "\", \"release\": \"";
            post += upiData.Release;
            post += "\", \"master\": \"";
            post += upiData.Master;
            post += "\", \"build\": \"";
            post += upiData.Build;
            post += "\", \"user_comments\": ";
            post += JsonConvert.SerializeObject(browserForm.formData);
            post += " }";
            var response = SendToCER(null, "POST", post, config.Authentication);
            if (response != null)
            {
              var responseStream = new StreamReader(response.GetResponseStream());
              var responseString = responseStream.ReadToEnd();
              createReport = JsonConvert.DeserializeObject<CreateCPR>(responseString);
            }
          }
        }
        catch (Exception exp)
        {
          Logging.ReportException(exp);
        }

        if (createReport.data.cpr_id != "")
        {
          var fileInfo = new FileInfo(compressedFileName);
          long fileSize = fileInfo.Length;
          // A zip above the server's maximum size is never uploaded; the user is told instead.
          if (fileSize <= createReport.data.max_file_size_limit_bytes)
          {
            try
            {
              using (FileStream fs = new FileStream(compressedFileName, FileMode.Open, FileAccess.Read))
              {
                // multipart upload
                int nParts = (int)(fileSize / createReport.data.min_part_file_size_limit_bytes);
                byte[] buffer = new byte[createReport.data.min_part_file_size_limit_bytes];
                if (fileSize % createReport.data.min_part_file_size_limit_bytes != 0)
                {
                  nParts++;
                }
                List<Etag> etags = new List<Etag>();
                for (int partNum = 1; partNum <= nParts; ++partNum)
                {
                  // Integer math: with 3 parts, 100/3 = 33, so the progress shows 33, 66 and 99.
                  waitDlg.SetInfoText(string.Format(LocalResources.Upload_Progress, 100 / nParts * partNum));
                  // Each read fills at most one buffer; the final part is usually shorter, and
                  // nData carries its real size.
                  int nData = fs.Read(buffer, 0, buffer.Length);
                  if (nData > 0)
                  {
                    var url = GeneratePresignedUrl(createReport.data.cpr_id, partNum, nData, config.Authentication);
                    if (url != "")
                    {
                      var etag = UploadPartData(url, buffer, nData);
                      if (etag != "")
                      {
                        etags.Add(new Etag
                        {
                          partNumber = partNum,
                          etag = etag
                        });
                      }
                      else
                      {
                        Logging.TraceMessage("Error uploading binary data block");
                        monitorSignalReceived = false;
                        break;
                      }
                    }
                    else
                    {
                      Logging.TraceMessage("Internal error generating the upload URL");
                      monitorSignalReceived = false;
                      break;
                    }
                  }
                  else
                  {
                    Logging.TraceMessage("Internal error reading a data file block");
                    monitorSignalReceived = false;
                    break;
                  }
                }
                // Any break leaves fewer ETags than parts, so completion is skipped and the report
                // is later deleted.
                if (etags.Count == nParts)
                {
                  waitDlg.SetInfoText(LocalResources.FinishUpload);
                  if (!CompleteUploadRequest(createReport.data.cpr_id, etags, config.Authentication))
                  {
                    Logging.TraceMessage("Cannot complete upload request");
                  }
                }
              }
            }
            catch (Exception exp)
            {
              Logging.ReportException(exp);
              monitorSignalReceived = false;
            }
          }
          else
          {
            Logging.TraceMessage("File size too big");
            // Closing the dialog first keeps it from covering the message box.
            waitDlg.Close();
            System.Windows.MessageBox.Show(LocalResources.DataTooLarge);
            monitorSignalReceived = false;
          }
        }
        else
        {
          // No report id means the create request failed or was never sent.
          monitorSignalReceived = false;
        }

        waitDlg.Close();
        if (monitorSignalReceived)
        {
          System.Windows.MessageBox.Show(LocalResources.ReportSubmitted, LocalResources.ThankYou);
        }
        else
        {
          // On failure, a created report is deleted so no partial upload is left.
          if (createReport.data.cpr_id != "")
          {
            DeleteCprReport(createReport.data.cpr_id, config.Authentication);
          }
          System.Windows.MessageBox.Show(LocalResources.InternalError);
        }
      }

      // XML analysis runs only when the marker file exists, and the raw trace is deleted
      // afterward; any error is shown to the user in a message box.
      if (config.AnalyzeOnly)
      {
        try
        {
          if (doParseResults(config.ResultFile))
          {
            parseResultFile(etlFileName, config.ResultFile);
          }
          File.Delete(etlFileName);
        }
        catch (Exception e)
        {
          if (waitDlg != null)
          {
            waitDlg.Close();
          }
          System.Windows.Forms.MessageBox.Show(e.Message);
        }
        if (waitDlg != null)
        {
          waitDlg.Close();
        }
      }

      // The zip is removed only when its name was generated here; on the analyze path no zip is
      // created.
      if (!bFileNameSpecified)
      {
        try
        {
          Logging.TraceMessage("Monitor is deleting file " + compressedFileName);
          File.Delete(compressedFileName);
        }
        catch (Exception e)
        {
          Logging.ReportException(e);
        }
      }
      return 0;
    }

    /// <summary>
    /// The config file is a one-shot handoff: it is deleted once read. Any failure returns null,
    /// which Invoke turns into exit code 1.
    /// </summary>
    Config ReadConfig(string configFile)
    {
      Config config = new Config();
      try
      {
        Logging.TraceMessage("Monitor is reading config file " + configFile);
        using (FileStream fs = new FileStream(configFile, System.IO.FileMode.Open))
        {
          config = Config.ReadFromStream(fs);
        }
        Logging.TraceMessage("Monitor is deleting config file " + configFile);
        File.Delete(configFile);
      }
      catch (Exception e)
      {
        Logging.ReportException(e);
        return null;
      }
      return config;
    }

    /// <summary>
    /// Turning TopMost on and off again brings the form to the front without leaving it always on
    /// top.
    /// </summary>
    private void BrowserForm_Shown(object sender, EventArgs e)
    {
      Form frm = sender as Form;
      if (frm != null)
      {
        frm.TopMost = true;
        frm.BringToFront();
        frm.TopMost = false;
      }
    }

    /// <summary>
    /// Zips the trace as "Report.etl", plus every file under the _acperf_Symbols.NGEN temp folder
    /// with its path relative to that folder, and then deletes the folder. Errors are logged only;
    /// the caller deletes the raw trace anyway.
    /// </summary>
    static void CompressFile(string fileName, string outfilename)
    {
      try
      {
        Logging.TraceMessage("Monitor is compressing etl file " + fileName + " to " + outfilename);
        var tempDir = Path.Combine(Path.GetTempPath(), "_acperf_Symbols.NGEN");
        using (var fileStream = ZipFile.Open(outfilename, ZipArchiveMode.Create))
        {
          FileInfo fileInfo = new FileInfo(fileName);
          fileStream.CreateEntryFromFile(fileInfo.FullName, "Report.etl");
          var files = Directory.GetFileSystemEntries(tempDir, "*", SearchOption.AllDirectories);
          foreach (var file in files)
          {
            FileInfo fi = new FileInfo(file);
            if ((fi.Attributes & FileAttributes.Directory) != FileAttributes.Directory)
            {
              // Stripping the folder and its separator turns tempDir + "\a\b.pdb" into the entry
              // name "a\b.pdb".
              fileStream.CreateEntryFromFile(fi.FullName, fi.FullName.Substring(tempDir.Length + 1));
            }
          }
        }

        DirectoryInfo d = new DirectoryInfo(tempDir);
        d.Delete(true);
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
      }
    }

    /// <summary>
    /// Splits a ';'-separated string into productline, release, master and build, so "A;B;C;D"
    /// fills all four. Any other field count leaves them null, and an exception such as a null
    /// input is swallowed.
    /// </summary>
    private class UPIData
    {
      public UPIData(string upiDataString)
      {
        try
        {
          string[] strings = upiDataString.Split(';');
          if (strings.Length == 4)
          {
            this.Productline = strings[0];
            this.Release = strings[1];
            this.Master = strings[2];
            this.Build = strings[3];
          }
        }
        catch (Exception)
        {
        }
      }
      public string Productline { get; set; }
      public string Release { get; set; }
      public string Master { get; set; }
      public string Build { get; set; }
    }
  }
}
