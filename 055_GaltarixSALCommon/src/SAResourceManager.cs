using System;
using System.Text;
using System.Resources;

using System.Globalization;
using System.Reflection;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// The base class for all resource managers in SAL.
    /// </summary>
    [CLSCompliant(true)]
    public class SAResourceManager : ResourceManager
    {
        #region Public Methods
        /// <summary>
        /// Constructs new instance of SAResourceManager.
        /// </summary>
        /// <param name='oType'>
        ///				Type of the instantiating class.
        /// </param>
        public SAResourceManager(Type oType) :
            base(oType.FullName, Assembly.GetAssembly(oType))
        {
        }


        /// <summary>
        /// Gets a string from the resource file.
        /// </summary>
        /// <param name='nResId'>
        ///				The numeric resource ID.
        /// </param>
        /// <returns>
        ///		The string found in the resource file.
        /// </returns>
        public string GetString(int nResId)
        {
            try
            {
                string strRetString = base.GetString(GetStringId(nResId));

                if (strRetString == null)
                {
                    Console.Error.WriteLine("\nGetString RESOURCE NOT FOUND ({0}): {1}", nResId, GetType().FullName);
                    Console.Error.WriteLine(GetResourceFileName(CultureInfo.CurrentCulture));
                    Console.Error.WriteLine(Assembly.GetCallingAssembly());
                }

                return strRetString;
            }
            catch (MissingManifestResourceException ex)
            {
                Console.Error.WriteLine("\nGetString RESOURCE NOT FOUND ({0}): {1}", nResId, GetType().FullName);
                Console.Error.WriteLine(GetResourceFileName(CultureInfo.CurrentCulture));
                Console.Error.WriteLine(Assembly.GetCallingAssembly());
                Console.Error.WriteLine(ex.Message);

                return "RESOURCE NOT FOUND ID " + nResId + " from " + GetType().FullName + "\n" + ex.Message;
            }
        }
        #endregion


        #region Public Overridable Methods
        /// <summary>
        /// Gets a formatted string from a resource file, using the passed
        /// parameters to format it accordingly.
        /// </summary>
        /// <param name='nResId'>
        ///				The numeric resource ID.
        /// </param>
        /// <param name='oaParameters'>
        ///				The array of objects.
        /// </param>
        /// <returns>
        ///		The string found in the resource file and formatted with the
        ///		given array of parameters.
        /// </returns>
        public string GetFormattedString(int nResId, params object[] oaParameters)
        {
            string strRetVal = GetString(nResId);

            if (oaParameters == null || strRetVal == null)
                return strRetVal;

            return new StringBuilder().AppendFormat(strRetVal, oaParameters).ToString();
        }
        #endregion


        #region Protected and Internal Methods
        /// <summary>
        /// Gets the string ID to use when performing ResourceManager.GetString()
        /// method calls.
        /// </summary>
        /// <param name='nResId'>
        ///				The numeric resource ID.
        /// </param>
        /// <returns>
        ///		The string ID to use in the GetString() method.
        /// </returns>
        protected static string GetStringId(int nResId)
        {
            return cm_strIDS + nResId.ToString();
        }

        /// <summary>
        /// Gets the numeric ID contained within the given string.
        /// </summary>
        /// <param name='strStringID'>
        ///				The string ID.
        /// </param>
        /// <returns>
        ///		The numeric ID contained within the given string ID.
        /// </returns>
        protected internal static int GetKeyValue(string strStringID)
        {
            // Skip past the tag at the beginning of the key.
            String strNumVal = strStringID.Substring(cm_strIDS.Length);

            // Convert this remainder into an integer.
            return Int32.Parse(strNumVal);
        }

        /// <summary>
        /// Creates an array of a single object.
        /// </summary>
        /// <param name='strParam0'>
        ///				The object to place in the array.
        /// </param>
        /// <returns>
        ///		A collection of the one object.
        /// </returns>
        protected static object[] GetObjArray(string strParam0)
        {
            return new object[] { strParam0 };
        }

        /// <summary>
        /// Creates an array of two objects.
        /// </summary>
        /// <param name='strParam0'>
        ///				The first object to place in the array.
        /// </param>
        /// <param name='strParam1'>
        ///				The second object to place in the array.
        /// </param>
        /// <returns>
        ///		A collection of the two objects.
        /// </returns>
        protected static object[] GetObjArray(string strParam0, string strParam1)
        {
            return new object[] { strParam0, strParam1 };
        }

        /// <summary>
        /// Creates an array of three objects.
        /// </summary>
        /// <param name='strParam0'>
        ///				The first object to place in the array.
        /// </param>
        /// <param name='strParam1'>
        ///				The second object to place in the array.
        /// </param>
        /// <param name='strParam2'>
        ///				The third object to place in the array.
        /// </param>
        /// <returns>
        ///		A collection of the three objects.
        /// </returns>
        protected static object[] GetObjArray(string strParam0, string strParam1, string strParam2)
        {
            return new object[] { strParam0, strParam1, strParam2 };
        }

        protected static string GetResourceName(Type oType, string strResourceName)
        {
            string[] astrManifestResourceNames = oType.Assembly.GetManifestResourceNames();

            string strManifestResourceNameMatch;
            if (astrManifestResourceNames != null)
            {
                // compare name case insensitive (resource file name could 
                // have been uppercased). Also include resource extension.
                strManifestResourceNameMatch = strResourceName + cm_strResSuffix;
                foreach (String strManifestResourceName in astrManifestResourceNames)
                {
                    if (strManifestResourceName.IndexOf(strManifestResourceNameMatch) > 0)
                    {
                        return (strManifestResourceName.Replace(cm_strResSuffix, String.Empty));
                    }
                }
            }
            return strResourceName;
        }
        #endregion

        #region Variables
        /// <summary>
        /// The prefix of all ID strings in the string table (PREFIX + NUM_ID).
        /// </summary>
        protected internal const string cm_strIDS = "IDS_";

        /// <summary>
        /// The resource sufix for all .NET resource files.
        /// </summary>
        private const string cm_strResSuffix = ".resources";
        #endregion
    }
}
