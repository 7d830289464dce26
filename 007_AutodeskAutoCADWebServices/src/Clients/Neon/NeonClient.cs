/*
 * Builds gallery-site URLs from the static WebSiteUrl and sends the email-notification setting to
 * that site with a GET request. WebSiteUrl must be assigned first, as
 * ServiceConfigurator.Configure does, and every URL here is that base plus a path.
 * SetEmailNotification goes through InvokeSetEmailNotification to GetStringResponse, which returns
 * the body of a 200 reply and throws HttpWebRequestException otherwise.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.Neon
{
  using Autodesk.AutoCAD.Internal;
  using System;
  using System.IO;
  using System.Net;

  public class NeonClient
  {
    public static string WebSiteUrl { get; set; }

    private static string GetStringResponse(HttpWebRequest request)
    {
      using (HttpWebResponse response = request.GetResponse() as HttpWebResponse)
      {
        if (HttpStatusCode.OK == response.StatusCode)
        {
          using (StreamReader reader = new StreamReader(response.GetResponseStream()))
          {
            return reader.ReadToEnd();
          }
        }
        throw new HttpWebRequestException(response);
      }
    }

    private static string InvokeSetEmailNotification(string userId, bool notifyByEmail)
    {
      if (userId == null)
      {
        throw new ArgumentNullException("userId");
      }

      // With base B, notifyByEmail true and userId u1, the URL is
      // B/DataProxy.aspx?t=acad&ce=1&uid=u1.
      var url = string.Format("{0}/DataProxy.aspx?t=acad&ce={1}&uid={2}"
          , WebSiteUrl
          , (notifyByEmail ? "1" : "0"), userId);
      HttpWebRequest request = WebRequest.Create(url) as HttpWebRequest;
      request.Method = HttpMethod.GET.ToString().ToUpper();
      return GetStringResponse(request);
    }

    #region Public methods
    public static bool SetEmailNotification(string userId, bool notifyByEmail)
    {
      string response = InvokeSetEmailNotification(userId, notifyByEmail);
      // Returns true whenever the call completes; a non-200 reply or a network failure surfaces as
      // an exception, and the body is not inspected.
      return true;
    }

    public static string MyGalleryUrl
    {
      get
      {
        return NeonClient.WebSiteUrl + "/mygallery.aspx";
      }
    }

    public static string HelpUrl
    {
      get
      {
        return NeonClient.WebSiteUrl + "/help.html";
      }
    }

    public static string GetMyGalleryUrlForUser(string userId)
    {
      if (userId == null)
      {
        throw new ArgumentNullException("userId");
      }
      return string.Format("{0}/index.aspx?uid={1}", NeonClient.WebSiteUrl, userId);
    }
    #endregion

  }
}
