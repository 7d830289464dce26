/*
 * Uploads a file to storage in two steps that must run in order. First, GetStorageUrl sends a
 * signed GET with host=s3 to the render service's /render/storage endpoint and gets back an upload
 * URL and a final URL. Then UploadFile PUTs the file bytes to that upload URL. The URLs live in
 * static properties, so they are shared by every caller and replaced on each GetStorageUrl call.
 * GetStorageResponse is the common check that turns any status other than 200 into
 * HttpWebRequestException.
 */
using System;
using System.IO;
using System.Net;
using Autodesk.AutoCAD.Internal;
using System.Text.Json;

namespace Autodesk.AutoCAD.WebServices.Clients.S3
{
    public class S3Client : OAuthClientBase
    {
        private const string DefaultContentType = "application/json; charset=utf-8";
        private const string StorageEndPoint = "/render/storage";

        public static string ServiceUrl { get; set; }
        private static string UploadUrl { get;  set; }
        public static string FinalUrl { get; set; }

        /// <summary>
        /// Returns the open response, which the caller must dispose, as GetStorageUrlResponse and
        /// InvokeUploadFile do.
        /// </summary>
        private static HttpWebResponse GetStorageResponse(System.Net.HttpWebRequest request)
        {
            HttpWebResponse response = request.GetResponse() as HttpWebResponse;
            if (HttpStatusCode.OK != response.StatusCode)
            {
                throw new HttpWebRequestException(response);
            }
            return response;
        }

        private static string BuildStorageUrl()
        {
            return $"{S3Client.ServiceUrl}{StorageEndPoint}";
        }

        private static S3StorageResponse GetStorageUrlResponse(HttpWebRequest request)
        {
            using HttpWebResponse response = GetStorageResponse(request);
            using var sr = new StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8);
            // JSON property names must match uploadSPDUrl and finalSPDUrl exactly, since
            // System.Text.Json matches names case-sensitively by default.
            return JsonSerializer.Deserialize<S3StorageResponse>(sr.ReadToEnd());
        }

        private static S3StorageResponse InvokeGetStorageUrl()
        {
            string requestUrl = BuildStorageUrl();

            HttpMethod httpMethod = HttpMethod.GET;
            var queryParams = new System.Collections.Generic.Dictionary<string, string>();
            queryParams.Add("host", "s3");
            HttpWebRequest request = CreateSignedRequest(httpMethod, requestUrl, queryParams);
            request.ContentType = DefaultContentType;
            return GetStorageUrlResponse(request);
        }

        private static void InvokeUploadFile(Stream fileStream, string fileName)
        {
            if (null == fileStream)
            {
                throw new ArgumentNullException("fileStream");
            }
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentException("fileName");
            }

            string uploadUrl = UploadUrl;
            string method = HttpMethod.PUT.ToString().ToUpperInvariant();
            // The PUT goes to the returned URL directly, without the bearer header
            // CreateSignedRequest adds.
            HttpWebRequest request = WebRequest.Create(uploadUrl) as HttpWebRequest;
            request.Method = method;
            request.Timeout = 45 * 60 * 1000; // 45 minutes
            using (Stream requestStream = request.GetRequestStream())
            {
                byte[] buffer = new byte[4096];
                int bytesRead = 0;
                // Copies from the stream's current position in 4096-byte chunks; a 10,000-byte
                // file goes as 4096, 4096 and 1808 bytes, then Read returns 0.
                while ((bytesRead = fileStream.Read(buffer, 0, buffer.Length)) > 0)
                {
                    requestStream.Write(buffer, 0, bytesRead);
                }
            }
            GetStorageResponse(request).Close();
        }

        #region Public methods

        public static bool GetStorageUrl()
        {
            string url = "";
            // Both URLs are cleared first, so if the request throws, a following upload sees an
            // empty URL rather than one from an earlier call.
            S3Client.FinalUrl = url;
            S3Client.UploadUrl = url;
            S3StorageResponse response = InvokeGetStorageUrl();
            S3Client.UploadUrl = response.uploadSPDUrl;
            S3Client.FinalUrl = response.finalSPDUrl;

            return response != null;
        }

        public static void UploadFile(string filePath)
        {
            if (filePath == null)
            {
                throw new ArgumentException("filePath");
            }
            var fileName = System.IO.Path.GetFileName(filePath);
            // Opened read-only with FileShare.Read, so other readers may keep the file open; the
            // stream is closed afterwards even if the upload throws.
            using (var fileStream = new System.IO.FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                UploadFile(fileStream, fileName);
            }
        }

        public static void UploadFile(Stream fileStream, string fileName)
        {
            InvokeUploadFile(fileStream, fileName);
        }
        #endregion
    }
}
