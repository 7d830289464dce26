/*
 * Points the static clients at their service URLs for the server that WSUtils.GetServer reports.
 * For staging or production, Configure sets the OAuth consumer values and asks GetServiceURL for
 * the RaaS, Neon and S3 URLs. These come from string values under the product's machine registry
 * key. If any of the three URLs is still empty afterwards, all three are replaced together by
 * built-in defaults, so none is empty once Configure returns.
 */
using Autodesk.AutoCAD.WebServices.Clients.Neon;
using Autodesk.AutoCAD.WebServices.Clients.RaaS;
using Autodesk.AutoCAD.WebServices.Clients.S3;
using System;
using System.Security.AccessControl;

namespace Autodesk.AutoCAD.WebServices.Clients
{
  using Autodesk.AutoCAD.Internal;
  using System.Security;
  using Autodesk.AutoCAD.WebServices.Clients.RaaS;
  using Autodesk.AutoCAD.WebServices.Clients.Neon;
  using Autodesk.AutoCAD.WebServices.Clients.S3;
  using Autodesk.AutoCAD.ApplicationServices;
  using Autodesk.AutoCAD.DatabaseServices;
  using Autodesk.AutoCAD.Runtime;
  using Microsoft.Win32;

  public class ServiceConfigurator
  {
    /// <summary>
    /// Appended to the product root key to form the subkey that holds the URL values named below.
    /// </summary>
    private const string SERVICE_URL_REG_KEY = "\\Applications\\AcCloudRender";
    private const string RAASPRODURL_REG_NAME = "RAASPRODURL";
    private const string NEONPRODURL_REG_NAME = "NEONPRODURL";
    private const string S3PRODURL_REG_NAME = "S3PRODURL";
    private const string NITROGENPRODURL_REG_NAME = "NITROGENPRODURL";
    private const string RAASSTAGINGURL_REG_NAME = "RAASSTAGINGURL";
    private const string NEONSTAGINGURL_REG_NAME = "NEONSTAGINGURL";
    private const string NITROGENSTAGINGURL_REG_NAME = "NITROGENSTAGINGURL";
    private const string S3STAGINGURL_REG_NAME = "S3STAGINGURL";

    public enum ServerType
    {
      Staging = 0,
      Production = 1
    }

    public enum ServiceType
    {
      RaaS,
      Neon,
      Nitrogen,
      S3
    }

    public static void Configure()
    {
      var server = WSUtils.GetServer();
      // Any other server value skips both branches, so the URLs keep their earlier values, or get
      // the defaults below if any is empty.
      if (WSUtils.Server.Staging == server)
      {
        OAuthClientBase.ConsumerKey = "STAGING_CONSUMER_KEY";
        OAuthClientBase.ConsumerSecret = "STAGING_CONSUMER_SECRET";

        RaaSClient.ServiceUrl = GetServiceURL(ServiceType.RaaS, ServerType.Staging);
        NeonClient.WebSiteUrl = GetServiceURL(ServiceType.Neon, ServerType.Staging);
        S3Client.ServiceUrl = GetServiceURL(ServiceType.S3, ServerType.Staging);
      }
      else if (WSUtils.Server.Production == server)
      {
        OAuthClientBase.ConsumerKey = "PRODUCTION_CONSUMER_KEY";
        OAuthClientBase.ConsumerSecret = "PRODUCTION_CONSUMER_SECRET";

        RaaSClient.ServiceUrl = GetServiceURL(ServiceType.RaaS, ServerType.Production);
        NeonClient.WebSiteUrl = GetServiceURL(ServiceType.Neon, ServerType.Production);
        S3Client.ServiceUrl = GetServiceURL(ServiceType.S3, ServerType.Production);
      }

      // fallback if we don't have one of the urls
      if (string.IsNullOrEmpty(RaaSClient.ServiceUrl) ||
          string.IsNullOrEmpty(NeonClient.WebSiteUrl) ||
          string.IsNullOrEmpty(S3Client.ServiceUrl))
      {
        // For example, if the registry gives RaaS and Neon URLs but no S3 URL, all three are
        // replaced here, including the two that were found.
        RaaSClient.ServiceUrl = "https://render-service.example";
        NeonClient.WebSiteUrl = "https://render-gallery.example";
        S3Client.ServiceUrl = "https://render-service.example";
      }
    }

    public static string GetServiceURL(ServiceType serviceType, ServerType serverType)
    {
      string keyName;
      // Each service and server pair maps to one registry value name; any ServerType other than
      // Production selects the staging name.
      switch (serviceType)
      {
        case ServiceType.RaaS:
          keyName = serverType == ServerType.Production ? RAASPRODURL_REG_NAME : RAASSTAGINGURL_REG_NAME;
          break;
        case ServiceType.Neon:
          keyName = serverType == ServerType.Production ? NEONPRODURL_REG_NAME : NEONSTAGINGURL_REG_NAME;
          break;
        case ServiceType.Nitrogen:
          keyName = serverType == ServerType.Production ? NITROGENPRODURL_REG_NAME : NITROGENSTAGINGURL_REG_NAME;
          break;
        case ServiceType.S3:
          keyName = serverType == ServerType.Production ? S3PRODURL_REG_NAME : S3STAGINGURL_REG_NAME;
          break;
        default:
          return string.Empty;
      }

      string serviceURL = string.Empty;
   
      Autodesk.AutoCAD.Runtime.RegistryKey cloudRenderServiceUrlKey = null;
      try
      {
        string productRootKeyName = HostApplicationServices.Current.MachineRegistryProductRootKey;
        // Strips the part after the last colon, so Root\Product:suffix becomes Root\Product; a
        // colon at index 0 is kept.
        int lastIndex = productRootKeyName.LastIndexOf(':');
        if (lastIndex > 0)
        {
          productRootKeyName = productRootKeyName.Substring(0, lastIndex);
        }
        if (productRootKeyName != null)
        {
          // Opened for reading only; a missing subkey gives null, and the method falls through to
          // the empty result.
          cloudRenderServiceUrlKey = Autodesk.AutoCAD.Runtime.Registry.LocalMachine.OpenSubKey(productRootKeyName + SERVICE_URL_REG_KEY, RegistryKeyPermissionCheck.ReadSubTree, RegistryRights.ExecuteKey);
          if (cloudRenderServiceUrlKey != null)
          {
            // A value that is not a string makes the cast throw, and the catch turns that into an
            // empty result.
            serviceURL = (string)cloudRenderServiceUrlKey.GetValue(keyName);
            if (!String.IsNullOrEmpty(serviceURL))
            {
              return serviceURL;
            }
          }
        }
      }
      catch (System.Exception)
      {
        // suppress exception
      }
      // Empty means not found or failed, and Configure's IsNullOrEmpty check treats it as a
      // missing URL.
      return string.Empty;
    }
  }
}
