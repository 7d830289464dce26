/*
 * Holds a configuration document in memory as an XML string loaded from a file, reads string and
 * integer values out of it, and writes every update straight back to the same file. Each update
 * reparses the string, adds or sets a child element, reserializes it and overwrites the file;
 * HasChanged always reports false.
 */
using System.IO;

using Galtarix.RENLETEC.Xml;
using Galtarix.ObroVia;

namespace Galtarix.ObroVia
{
    class ConfigInternalUse : DorvolinConfig
    {
        string m_strConfigElement;
        string m_strFilePath = "";

        internal ConfigInternalUse(string strFilePath, string strPassword):base(strPassword)
        {
            m_strFilePath = strFilePath;
            DataElement oElement = new DataElement();
            oElement.LoadFromFile(strFilePath, System.Xml.ValidationType.None);
            // Only the serialized string is kept; the DataElement is discarded, and each later
            // read or update works from this string.
            m_strConfigElement = oElement.GetXmlString(true);
        }

        //inherited methods
        protected override string ReadConfigStringValue(string strParent, string strKey, string strDefaultValue) {

            string strValue = strDefaultValue;
            DataElement oElement = GetElement(m_strConfigElement, strParent, strKey);
            if (oElement != null && oElement.IsNull() == false) {
                strValue = oElement.ElementText;
            }

            return strValue;
        }
        protected override int ReadConfigIntValue(string strParent, string strKey, int nDefaultValue) {

            int nValue = nDefaultValue;
            DataElement oElement = GetElement(m_strConfigElement, strParent, strKey);
            if (oElement != null && oElement.IsNull()==false) {
                // int.Parse throws when the element text is not a whole number, so a non-numeric
                // value surfaces as an exception instead of falling back to the default.
                nValue = int.Parse(oElement.ElementText);
            }

            return nValue;
        }
        protected override bool HasChanged() {
            return false;
        }
        protected override void UpdateConfigValue(string strParent, string strKey, object oValue) {
            // Make sure we are not trying to save a boolean, since C++ doesn't have the same level of type support
            oValue = ConvertBooleanToOneOrZero(oValue);
            DataElement oConfig = new DataElement();
            // Rebuilding the element from the current string and reserializing it afterward keeps
            // m_strConfigElement the single copy that later reads see.
            oConfig.SetXmlString(m_strConfigElement);
            DataElement oElement = CreateChildElement(oConfig, strParent, strKey);
            oElement.ElementText = oValue.ToString();
            m_strConfigElement = oConfig.GetXmlString(true);
            UpdateConfigFile();
        }
        protected override void UpdateConfigFile() {
            // Passing false overwrites the file rather than appending, so the file ends up holding
            // exactly the current serialized document.
            StreamWriter oWriter = new StreamWriter(m_strFilePath, false);
            oWriter.Write(m_strConfigElement);
            oWriter.Flush();
            oWriter.Close();
            oWriter = null;
        }
    }
}
