using System;
using System.Configuration;

namespace Galtarix.ObroVia
{
    /// <summary>
    /// Class to expose application settings in an XML config file
    /// </summary>
    public class AppSettings : IAppSettings
    {
        public string IbmDb2
        {
            get
            {
                return ReadAppSetting("IBM.Data.DB2");
            }
        }

        public string Oracle
        {
            get
            {
                return ReadAppSetting("Oracle.DataAccess");
            }
        }        

        /// <summary>
        /// Reads an AppSetting key.
        /// </summary>
        /// <param name="strKey">The key.</param>
        /// <returns>The value of the key which was read(as a string).</returns>
        protected static string ReadAppSetting(string strKey)
        {
            // A missing key ends up as an empty string instead of an exception, so callers must
            // treat "" as not set.
            string sValue = "";
            try
            {
                AppSettingsReader asrApp = new AppSettingsReader();
                sValue = (string)asrApp.GetValue(strKey, typeof(string));
            }
            catch (InvalidOperationException)
            {
                ;// Return empty string in this case
            }

            return sValue;
        }
    }
}
