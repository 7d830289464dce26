/*
 * Asks the intake service whether a newer agent exists and, if it does, opens the upgrade page in
 * a browser window. Invoke builds the check URI from settings, fetches it through WebMinion and
 * parses the JSON reply into PluginUpgrade.
 */
using System;
using System.Reflection;
using System.Net;
using System.Windows.Forms;
using PerfMonAgent.DataContract;
using PerfMonAgent.Utility;
using System.IO;
using System.Collections.Generic;

namespace PerfMonAgent.Command
{
    class Upgrade : ICommand
    {
        /// <summary>
        /// Run "/upgrade" command
        /// </summary>


        public int Invoke(Dictionary<int, object> args)
        {
            try
            {
                var builder = new UriBuilder(Properties.Settings.Default.IntakeHost);
                builder.Path = Properties.Settings.Default.VersionCheckURL;

                var assembly = Assembly.GetExecutingAssembly();
                var version = assembly.GetName().Version.ToString();
                var query = String.Format("name=AcPerfMonAgent&version={0}", version.ToString());
                builder.Query = query;

                var minion = new WebMinion();
                WebResponse response = null;
                var rval = minion.GetResponse(builder.Uri, out response);
                if (rval != ReturnCode.kOk)
                {
                    return (int)rval;
                }
                var upgrade = PluginUpgrade.ReadFromJSONStream(response.GetResponseStream());
                // A reply that cannot be parsed becomes null and is reported as kError.
                if (upgrade == null)
                {
                    return (int)ReturnCode.kError;
                }
                if (upgrade.Newer)
                {
                    builder.Path = Properties.Settings.Default.VersionUpgradeURL;
                    // Application.Run blocks until the browser form closes, so Invoke returns only
                    // afterwards.
                    Application.Run(new BrowserForm(builder.Uri));
                }

                return (int)ReturnCode.kOk;
            }
            catch (Exception ex)
            {
                // Any exception is logged and mapped to kError instead of escaping.
                Logging.ReportException(ex);
                return (int)ReturnCode.kError;
            }
        }
    }
}
