/*
 * A ResourceManager that looks up strings by integer ID and can format them with arguments. An ID
 * such as 42 is turned into the key "IDS_42". SALicSrvRes binds it to the resource set named after
 * SALicSrvRes's full type name in that type's assembly. When a string is missing, it writes
 * diagnostics to standard error and returns null. When the resource set itself is missing, it
 * returns a "RESOURCE NOT FOUND" text instead of throwing.
 */
using System;
using System.Text;
using System.Resources;
using System.Reflection;

namespace Galtarix.SAL.Inf
{
    #region Resource Manager Classes

    internal class SAInfResourceManager : ResourceManager
    {
        protected internal const string cm_strIDS = "IDS_";
        private const string cm_strResSuffix = ".resources";

        protected static string GetStringId(int nResId)
        {
            return cm_strIDS + nResId.ToString();
        }

        /// <summary>
        /// The inverse of GetStringId: "IDS_42" gives 42. Non-digits after the prefix make
        /// int.Parse throw FormatException, and a string shorter than the prefix makes Substring
        /// throw.
        /// </summary>
        protected internal static int GetKeyValue(string strStringID)
        {
            string strNumber = strStringID.Substring(cm_strIDS.Length);
            return int.Parse(strNumber);
        }

        protected static object[] GetObjArray(string strParam0)
        {
            object[] oParams = new Object[1];
            oParams[0] = strParam0;
            return oParams;
        }
        protected static object[] GetObjArray(string strParam0, string strParam1)
        {
            object[] oParams = new Object[2];
            oParams[0] = strParam0;
            oParams[1] = strParam1;
            return oParams;
        }
        protected static object[] GetObjArray(string strParam0, string strParam1, string strParam2)
        {
            object[] oParams = new Object[3];
            oParams[0] = strParam0;
            oParams[1] = strParam1;
            oParams[2] = strParam2;
            return oParams;
        }

        /// <summary>
        /// Returns the first manifest name that contains name + ".resources" after position 0, with
        /// the suffix removed. For example, "Res" matches "Ns.Res.resources" and gives "Ns.Res". A
        /// name that matches only at index 0, or no match at all, returns the input unchanged.
        /// </summary>
        protected static string GetResourceName(Type oType, string strResourceName)
        {
            string[] strArr = oType.Assembly.GetManifestResourceNames();
            if (strArr != null)
            {
                string m = strResourceName + cm_strResSuffix;
                foreach (string s in strArr)
                {
                    if (s.IndexOf(m) > 0)
                    {
                        return s.Replace(cm_strResSuffix, "");
                    }
                }
            }
            return strResourceName;

        }

        /// <summary>
        /// The base name is the type's full name, so the embedded resource must be named, for
        /// example, "Galtarix.SAL.Inf.SALicSrvRes.resources".
        /// </summary>
        public SAInfResourceManager(Type oType) : base(oType.FullName, Assembly.GetAssembly(oType))
        {
        }

        public string GetString(int nResId)
        {
            try
            {
                // Calls the base ResourceManager.GetString(string) with the "IDS_" key. That call
                // returns null, rather than throwing, for an unknown key in an existing resource
                // set.
                String strString = GetString(GetStringId(nResId));
                if (strString == null)
                {
                    Console.Error.WriteLine("\nGetString RESOURCE NOT FOUND:" + this.GetType().FullName);
                    Console.Error.WriteLine(GetResourceFileName(System.Globalization.CultureInfo.CurrentCulture));
                    Console.Error.WriteLine(Assembly.GetCallingAssembly());
                }
                return strString;
            }
            catch (MissingManifestResourceException oExc)
            {
                Console.Error.WriteLine("\nGetString RESOURCE NOT FOUND:" + this.GetType().FullName);
                Console.Error.WriteLine(GetResourceFileName(System.Globalization.CultureInfo.CurrentCulture));
                Console.Error.WriteLine(Assembly.GetCallingAssembly());
                Console.Error.WriteLine(oExc.Message);
                return "RESOURCE NOT FOUND ID " + nResId + " from " + this.GetType().FullName + "\n" + oExc.Message;
            }
        }
        /// <summary>
        /// A null array returns the raw text. With no extra arguments, params supplies an empty
        /// array, so the text still goes through AppendFormat, and any placeholder in it throws
        /// FormatException.
        /// </summary>
        public string GetFormattedString(int nResId, params Object[] oaParameters)
        {
            string strUnformattedMessage = GetString(nResId);
            if (oaParameters == null)
            {
                return strUnformattedMessage;
            }
            else
            {
                return new StringBuilder().AppendFormat(strUnformattedMessage, oaParameters).ToString();
            }
        }
    }

    internal class SALicSrvRes : SAInfResourceManager
    {
        public SALicSrvRes() : base(typeof(SALicSrvRes))
        {
        }
    }


    #endregion
}
