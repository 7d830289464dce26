/*
 * Talks to the render service at ServiceUrl. StartRender posts a RaaSJob as JSON, and QueryStatus
 * asks for the state of jobs by id. Each call builds a signed request through CreateSignedRequest,
 * sends it, and passes the response to a reader. The reader deserializes a 200 reply with one of
 * the three shared DataContractJsonSerializer instances and throws HttpWebRequestException for any
 * other status. ServiceUrl must be set beforehand, as ServiceConfigurator.Configure does.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.RaaS
{
  using Autodesk.AutoCAD.Internal;
  using System;
  using System.Collections.Generic;
  using System.IO;
  using System.Linq;
  using System.Net;
  using System.Web;
  using System.Runtime.Serialization.Json;

  public class RaaSClient : OAuthClientBase
  {
    /// <summary>
    /// Serializers are built once per type and reused by every call.
    /// </summary>
    private static DataContractJsonSerializer mRenderingJobSerializer = new DataContractJsonSerializer(typeof(RaaSJob));
    private static DataContractJsonSerializer mRenderingResponseSerializer = new DataContractJsonSerializer(typeof(RaaSResponse));
    private static DataContractJsonSerializer mRenderingQueryResponseSerializer = new DataContractJsonSerializer(typeof(RaaSQueryResponse));

    public static string ServiceUrl { get; set; }

    private static RaaSResponse GetRenderingResponse(HttpWebRequest request)
    {
      using (HttpWebResponse response = request.GetResponse() as HttpWebResponse)
      {
        if (HttpStatusCode.OK == response.StatusCode)
        {
          using (Stream responseStream = response.GetResponseStream())
          {
            return mRenderingResponseSerializer.ReadObject(responseStream) as RaaSResponse;
          }
        }
        throw new HttpWebRequestException(response);
      }
    }

    private static RaaSResponse InvokeStartRender(RaaSJob renderingJob)
    {
      if (renderingJob == null)
      {
        throw new ArgumentNullException("renderingJob");
      }
      string url = ServiceUrl + "/render.ashx";
      HttpWebRequest request = CreateSignedRequest(
          httpMethod: HttpMethod.POST,
          url: url);
      // Content type, Expect100Continue and Timeout have to be set before GetRequestStream, since
      // HttpWebRequest rejects such changes once the body stream is open.
      request.ContentType = "application/json";
      // Sends the body at once instead of waiting for a 100-Continue reply from the server.
      request.ServicePoint.Expect100Continue = false;
      request.Timeout = 45 * 60 * 1000; // 45 minutes
      using (Stream requestStream = request.GetRequestStream())
      {
        // The stream is closed before GetRenderingResponse runs, which completes the body before
        // GetResponse is called.
        mRenderingJobSerializer.WriteObject(requestStream, renderingJob);
      }
      return GetRenderingResponse(request);
    }

    private static RaaSQueryResponse GetQueryResponse(HttpWebRequest request)
    {
      using (HttpWebResponse response = request.GetResponse() as HttpWebResponse)
      {
        if (HttpStatusCode.OK == response.StatusCode)
        {
          using (Stream responseStream = response.GetResponseStream())
          {
            return mRenderingQueryResponseSerializer.ReadObject(responseStream) as RaaSQueryResponse;
          }
        }
        throw new HttpWebRequestException(response);
      }
    }

    private static RaaSQueryResponse InvokeQueryStatus(string[] ids)
    {
      if (ids == null)
      {
        throw new ArgumentNullException("ids");
      }

      // An empty array is rejected, so the query never carries an empty jobid list.
      if (ids.Length == 0)
      {
        throw new ArgumentException("ids");
      }

      HttpMethod httpMethod = HttpMethod.GET;
      string url = string.Format("{0}/query/renderings", ServiceUrl);
      // Ids are comma-joined into one q value; ids a and b give the query q=jobid=a,b.
      var queryParams = new Dictionary<string, string>()
      {
          {"q", "jobid=" + string.Join(",", ids)}
      };

      HttpWebRequest request = CreateSignedRequest(httpMethod, url, queryParams);
      request.Method = HttpMethod.GET.ToString().ToUpper();
      return GetQueryResponse(request);
    }

    private static RaaSResponse InvokeCancel(string id)
    {
      if (id == null)
      {
        throw new ArgumentNullException("id");
      }

      // The id goes straight into the query string, and CreateSignedRequest keeps it because
      // parameters is null.
      string url = string.Format("{0}/render/cancel?id={1}", ServiceUrl, id);

      return GetRenderingResponse(CreateSignedRequest(
          httpMethod: HttpMethod.GET,
          url: url,
          parameters: null));
    }

    #region Public methods

    public static RaaSRendering[] StartRender(RaaSJob renderingJob)
    {
      RaaSResponse response = InvokeStartRender(renderingJob);
      // A missing body or an is_success other than T yields null, and the response's Error text is
      // dropped.
      if (response == null || !response.IsSuccess)
      {
        return null;
      }

      return response.Renderings;
    }

    public static RaaSQueryRendering[] QueryStatus(string[] ids)
    {
      RaaSQueryResponse response = InvokeQueryStatus(ids);
      // Only a null deserialization result yields null; this response type has no success flag.
      if (response == null)
      {
        return null;
      }
      return response.Renderings;
    }

    #endregion
  }
}
