using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Linq;

namespace Autodesk.AutoCAD.CustomMigrator
{
    public abstract class RegEntry
    {
        #region Enums

        public enum Type { SubNode, Value };
        public enum ValType { Unknown, String, DWord, Binary };

        #endregion Enums

        #region Data

        /// <summary>
        /// The registry node name.
        /// </summary>
        public string NodeName;

        /// <summary>
        /// The name of the registry key or value.
        /// </summary>
        public string currentValueName;

        /// <summary>
        /// Indicates this is the root node under which all the profiles are stored.
        /// </summary>
        public bool rootProfileNode;


        internal ProductInfo _prodInfo;

        /// <summary>
        /// Type of this registry entry.  It can either be a registry
        /// subkey or a value beneath a registry subkey.
        /// </summary>
        public Type eType;

        /// <summary>
        /// Data type of the registry value.
        /// </summary>
        public ValType CurrentValType;

        /// <summary>
        /// If eValTyep is REG_SZ, this variable
        /// contains that value.
        /// </summary>
        public string StringVal;

        /// <summary>
        /// If eValTyep is REG_DWORD, this variable
        /// contains that value.
        /// </summary>
        public int DWordVal;

        /// <summary>
        /// If eValTyep is REG_BINARY, this variable
        /// contains that value.
        /// </summary>
        public byte[] ArrayVal;

        #endregion Data

        internal abstract bool CreateDestinationEntry();
        internal abstract void DeleteDestinationEntry();
        internal abstract bool ValidateSource();
        internal abstract bool WriteDestinationValue(ProfileMigrator Caller, RegWalker.RegEntryAction action);
        internal abstract StringCollection GetFiles(ProfileMigrator Caller, string profileName);
        internal abstract void CopyFiles(ProfileMigrator Caller, RegValuePair sourceValue, StringCollection sc);
        internal abstract StringCollection GetSrcValueNames();
        internal abstract object GetSrcValue(string value);
        internal abstract StringCollection GetSrcSubKeyNames();

        internal RegEntry() //default constructor
        {
            eType = Type.SubNode;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="sourceNodeName">Node name</param>
        public RegEntry(string sourceNodeName, ProductInfo prodInfo)
        {
            NodeName = sourceNodeName;
            eType = Type.SubNode;
            _prodInfo = prodInfo;
        }

        /// <summary>
        /// Values of any type other than int, string or byte[] leave CurrentValType and the value
        /// fields from the previous call unchanged. A null value throws.
        /// </summary>
        public void SetCurrentValue(string valueName, object value)
        {
            currentValueName = valueName;
            eType = Type.Value;

            if (value.GetType() == typeof(int))
            {
                CurrentValType = ValType.DWord;
                DWordVal = (int)value;
            }
            else if (value.GetType() == typeof(string))
            {
                CurrentValType = ValType.String;
                StringVal = (string)value;
            }
            else if (value.GetType() == typeof(byte[]))
            {
                CurrentValType = ValType.Binary;
                ArrayVal = (byte[])value;
            }
        }

        /// <summary>
        /// Matches a key written as "node\value" against this entry. The value name must match
        /// ignoring case, and the node part must be a suffix of NodeName. A key with no backslash
        /// matches only when NodeName is also null.
        /// </summary>
        internal bool RegKeyMatch(string partialRegKey)
        {
            bool status = false;
            bool valueMatched = false;

            int nIndex = partialRegKey.LastIndexOf("\\", System.StringComparison.Ordinal);
            string valueName = null, nodeName = null;

            if (nIndex == -1)
            {
                valueName = partialRegKey;
            }
            else
            {
                valueName = partialRegKey.Substring(nIndex + 1);
                nodeName = partialRegKey.Substring(0, nIndex);
            }


            if (valueName != null && string.Compare(valueName, currentValueName, true, CultureInfo.InvariantCulture) == 0)
            {
                valueMatched = true;
            }

            // The suffix test is a plain string test, so "Profiles\A" as nodeName also matches a
            // NodeName ending in "XProfiles\A".
            if ((NodeName == null && nodeName == null) ||
                 (NodeName != null && nodeName != null &&
                  NodeName.ToLowerInvariant().EndsWith(nodeName.ToLowerInvariant(), System.StringComparison.Ordinal)))
            {
                status = true;
            }

            if (valueMatched)
            {
                return status;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Merges this entry's semicolon-separated path list with the destination machine default.
        /// User paths already in the default are dropped, and trailing backslashes are ignored in
        /// the comparison. If the default is missing, StringVal is returned unchanged.
        /// </summary>
        public string HandleMultiPath(ProfileMigrator profileMigrator)
        {
            string result = "";
            // Stays true unless the first source path matches some default entry after encoding.
            // That decides whether the user-only paths go before or after the default.
            bool UseOnlyMachineValue = true;
            string destMachineValue = (string)profileMigrator.GetDefaultEntry(this, profileMigrator.DestProdInfo.m_regRootKey);
            if (destMachineValue == null)
                return StringVal;
            destMachineValue = profileMigrator.DestProdInfo.EnvVars.Expand(destMachineValue);
            StringCollection destMachinepath = new StringCollection();
            destMachinepath.AddRange(
                destMachineValue.Split(new char[] { ';' }, 100, System.StringSplitOptions.RemoveEmptyEntries));

            string[] srcSplit = StringVal.Split(new char[] { ';' }, 100, System.StringSplitOptions.RemoveEmptyEntries);
            for (int index = 0; index < srcSplit.Length; index++)
            {
                string destUserValue = srcSplit[index];
                destUserValue = destUserValue.TrimEnd(new char[] { '\\' }); //strip off any trailing backslashes
                if (destUserValue.Length > 0)
                {

                    bool bAddPath = true;

                    string destUserValueLessEnv = profileMigrator.TranslateFilePath(destUserValue);
                    destUserValueLessEnv = destUserValueLessEnv.Trim();
                    for (int j = 0; j < destMachinepath.Count; j++)
                    {
                        string destMachinevalueLessEnv = destMachinepath[j];

                        if (StringUtil.EqualsIgnoreCase(profileMigrator.DestProdInfo.EnvVars.Encode(destMachinevalueLessEnv),
                                             profileMigrator.SrcProdInfo.EnvVars.Encode(srcSplit[0])))
                        {
                            UseOnlyMachineValue = false;
                        }
                        destMachinevalueLessEnv = destMachinevalueLessEnv.TrimEnd(new char[] { '\\' });
                        if (destMachinevalueLessEnv.ToLowerInvariant().Equals(destUserValueLessEnv.ToLowerInvariant()))
                        {
                            bAddPath = false;
                            break;
                        }

                    }
                    if (bAddPath)
                    {
                        result += destUserValueLessEnv + ";";
                    }
                }
            }


            // Example: default "C:\D;" with user paths "C:\U" and "C:\D" gives result "C:\U;". If
            // the first user path is not in the default, the return is "C:\U;C:\D". Otherwise it
            // is the default, a separator, then the user paths.
            if (UseOnlyMachineValue)
            {
                destMachineValue = destMachineValue.TrimEnd(new char[] { ';' });
                return result + destMachineValue;
            }
            else
            {
                //Lets make sure we have a trailing semicolon
                if (!destMachineValue.EndsWith(";", System.StringComparison.Ordinal) && result.Length > 0)
                    destMachineValue += ";";

                result = result.TrimEnd(new char[] { ';' });

                return destMachineValue + result;
            }
        }

        /// <summary>
        /// Get the list of files with the given extension for a given path
        /// </summary>
        /// <param name="path">Path to search</param>
        /// <returns>List of files found at path</returns>
        protected string[] CreateFileList(string path, string extension)
        {
            string srcpath = _prodInfo.EnvVars.Expand(path);

            if (System.IO.Directory.Exists(srcpath))
            {
                string pattern = "*." + extension;
                return System.IO.Directory.GetFiles(srcpath, pattern);
            }

            return null;
        }

        /// <summary>
        /// Gets the files at a path and the .dwt files in its subdirectories
        /// </summary>
        /// <param name="path">the path to look in</param>
        /// <returns>list of files at that path.</returns>
        protected string[] GetTemplateAndSheetFileList(string path)
        {
            // With "*" the pattern becomes "*.*", so every file directly in the folder is listed.
            string[] templateFileList = this.CreateFileList(path, "*");
            templateFileList = templateFileList == null ? new string[0] : templateFileList;

            // A missing expanded path has no subfolders to search, as CreateFileList tolerates it.
            // Only the immediate subfolders are searched for .dwt files.
            string expandedPath = _prodInfo.EnvVars.Expand(path);
            foreach (string directory in Directory.Exists(expandedPath) ? Directory.GetDirectories(expandedPath) : new string[0])
            {
                string[] resultList = this.CreateFileList(directory, "dwt");
                resultList = resultList == null ? new string[0] : resultList;
                templateFileList = templateFileList.Concat(resultList).ToArray();
            }

            return templateFileList;
        }
    }
}
