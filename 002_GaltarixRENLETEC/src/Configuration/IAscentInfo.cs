using System;
using System.Xml.XPath;
using System.Runtime.InteropServices;
using System.Resources;

namespace Galtarix.RENLETEC.Configuration
{
    /// <summary>
    /// Interface AscentInfo
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("F8E2A86D-A49C-40d6-80B4-15F4B6BE3052")]
    public interface IAscentInfo
    {
        /// <summary>
        /// Gets the server path.
        /// </summary>
        /// <value>The server path.</value>
        string ServerPath { get; }

        /// <summary>
        /// Gets the local path.
        /// </summary>
        /// <value>The local path.</value>
        string LocalPath { get; }

        /// <summary>
        /// Gets the station ID.
        /// </summary>
        /// <value>The station ID.</value>
        string StationID { get; }

        /// <summary>
        /// Gets the station ID raw.
        /// </summary>
        /// <value>The station ID raw.</value>
        string StationIDRaw { get; }

        /// <summary>
        /// Gets or sets the instance ID.
        /// </summary>
        /// <value>The instance ID.</value>
        int InstanceID { get; set; }

        /// <summary>
        /// Determines whether this instance is standalone.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if this instance is standalone; otherwise, <c>false</c>.
        /// </returns>
        bool IsStandalone();

        /// <summary>
        /// Gets the exe path.
        /// </summary>
        /// <value>The exe path.</value>
        string ExePath { get; }

        /// <summary>
        /// Gets the product version.
        /// </summary>
        /// <value>The product version.</value>
        string ProductVersion { get; }

        /// <summary>
        /// Gets the file version.
        /// </summary>
        /// <value>The file version.</value>
        string FileVersion { get; }

        /// <summary>
        /// Gets the product version major.
        /// </summary>
        /// <value>The product version major.</value>
        int ProductVersionMajor { get; }

        /// <summary>
        /// Gets the product version minor.
        /// </summary>
        /// <value>The product version minor.</value>
        int ProductVersionMinor { get; }

        /// <summary>
        /// Gets the file version major.
        /// </summary>
        /// <value>The file version major.</value>
        int FileVersionMajor { get; }

        /// <summary>
        /// Gets the file version minor.
        /// </summary>
        /// <value>The file version minor.</value>
        int FileVersionMinor { get; }

        /// <summary>
        /// Gets the ascent HKLM.
        /// </summary>
        /// <value>The ascent HKLM.</value>
        string AscentHKLM { get; }

        /// <summary>
        /// Gets the ascent HKCU.
        /// </summary>
        /// <value>The ascent HKCU.</value>
        string AscentHKCU { get; }

        /// <summary>
        /// Gets the setting.
        /// </summary>
        /// <param name="strSetting">The str setting.</param>
        /// <param name="oDefaultValue">The o default value.</param>
        /// <param name="bCurrentUserKey">if set to <c>true</c> [b current user key].</param>
        /// <returns></returns>
        object GetRegistrySetting(String strSetting, Object oDefaultValue, bool bCurrentUserKey);

        /// <summary>
        /// Sets the setting.
        /// </summary>
        /// <param name="strSetting">The str setting.</param>
        /// <param name="oValue">The o value.</param>
        /// <param name="bCurrentUserKey">if set to <c>true</c> [b current user key].</param>
        void SetRegistrySetting(String strSetting, Object oValue, bool bCurrentUserKey);

        /// <summary>
        /// Gets the value named strValueName in subkey strSubKey.
        /// </summary>
        /// <param name="strSubKey">The str sub key.</param>
        /// <param name="strValueName">Name of the STR value.</param>
        /// <param name="oDefaultValue">The o default value.</param>
        /// <param name="bCurrentUserKey">if set to <c>true</c> [b current user key].</param>
        /// <returns></returns>
        Object GetSubKeyValue(String strSubKey, String strValueName, Object oDefaultValue, bool bCurrentUserKey);

        /// <summary>
        /// Sets the value of value strValueName in subkey strSubKey to the value oValue.
        /// </summary>
        /// <param name="strSubKey">The str sub key.</param>
        /// <param name="strValueName">Name of the STR value.</param>
        /// <param name="oValue">The o value.</param>
        /// <param name="bCurrentUserKey">if set to <c>true</c> [b current user key].</param>
        void SetSubKeyValue(String strSubKey, String strValueName, Object oValue, bool bCurrentUserKey);

        /// <summary>
        /// Gets the value of the string setting named strValueName in subkey strSubKey.
        /// </summary>
        /// <param name="strSubKey">The str sub key.</param>
        /// <param name="strValueName">Name of the STR value.</param>
        /// <param name="strDefaultValue">The STR default value.</param>
        /// <param name="bCurrentUserKey">if set to <c>true</c> [b current user key].</param>
        /// <returns></returns>
        String GetSubKeyValueString(String strSubKey, String strValueName, String strDefaultValue, bool bCurrentUserKey);

        /// <summary>
        /// Sets the value of string strVallue named strValueName in subkey strSubKey to the value oValue.
        /// </summary>
        /// <param name="strSubKey">The str sub key.</param>
        /// <param name="strValueName">Name of the STR value.</param>
        /// <param name="strValue">The STR value.</param>
        /// <param name="bCurrentUserKey">if set to <c>true</c> [b current user key].</param>
        void SetSubKeyValueString(String strSubKey, String strValueName, String strValue, bool bCurrentUserKey);

        /// <summary>
        /// Gets the value named strValueName in the root registry key strSetting.
        /// </summary>
        /// <param name="strSetting">The str setting.</param>
        /// <param name="strDefaultValue">The STR default value.</param>
        /// <param name="bCurrentUserKey">if set to <c>true</c> [b current user key].</param>
        /// <returns></returns>
        String GetRegistrySettingString(String strSetting, String strDefaultValue, bool bCurrentUserKey);

        /// <summary>
        /// Sets the value of value strValueName in the root registry key strSetting to the value oValue.
        /// </summary>
        /// <param name="strSetting">The str setting.</param>
        /// <param name="strValue">The STR value.</param>
        /// <param name="bCurrentUserKey">if set to <c>true</c> [b current user key].</param>
        void SetRegistrySettingString(String strSetting, String strValue, bool bCurrentUserKey);

        /// <summary>
        /// Gets the name of the culture info.
        /// </summary>
        /// <returns></returns>
        String CultureInfoName { get; }

        /// <summary>
        /// Gets the available languages.
        /// </summary>
        /// <returns></returns>
        String[] AvailableLanguages();

        /// <summary>
        /// Gets or sets the enable thread UI language.
        /// </summary>
        /// <value>The enable thread UI language.</value>
        bool EnableThreadUILanguage { get; set; }

        /// <summary>
        /// For productversion
        /// </summary>
        Int32 ServicePack { get; }
    }
}
