/*
 * VB.NET implementation of the script language contract. It supplies a VBCodeProvider and the
 * Imports keyword, and picks the import list and project template from the newest Visual Basic
 * version it detects. Detection probes from newest to oldest. For 2017 and later it first asks the
 * Visual Studio setup API with a version regular expression; every version then falls back to
 * registry keys for full Visual Studio, VB Express and Web Developer Express. AddCommonImports and
 * GetTemplateName each rerun the whole probe.
 */
using System;
using Microsoft.Win32;
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.VisualBasic;
using System.Text.RegularExpressions;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Interop;
using Microsoft.VisualStudio.Setup.Configuration;
using Galtarix.Capture.CaptureModule.InteropServices;
using Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    internal class VBLanguageUtility : IScriptLanguageUtility
    {

        /// <summary>
        /// Key formats whose {0} is filled with IsVbInstalled's version string. VB_ENCLOSURE and
        /// VB_INSTALL must both hold their values, while each Express key counts on its own.
        /// </summary>
        private const string VB_ENCLOSURE = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VisualStudio\{0}\Setup\VB";
        private const string VB_INSTALL = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VisualStudio\{0}";
        private const string VB_EXPRESS = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VBExpress\{0}";
        private const string VB_WEBDEV_EXPRESS = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\WDExpress\{0}";

        #region IScriptLanguageUtility Members

        public CodeDomProvider CreateCodeProvider()
        {
            return new VBCodeProvider();
        }

        public void AddCommonImports(ref CodeNamespace oNamespace)
        {
            oNamespace.Imports.Add(new CodeNamespaceImport("System"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));
            oNamespace.Imports.Add(new CodeNamespaceImport("System.Text"));
            // 2005 and 2008 get the older pair of namespaces; every other result, including
            // Unknown when nothing is detected, gets the newer pair.
            switch (GetInstalledVBVersion())
            {
                case VBVersion.VB2005:
                case VBVersion.VB2008:
                    oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.AscentCapture.Scripting"));
                    oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.AscentCaptureModule"));
                    break;

                default:
                    oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.AscentCapture.NetScripting"));
                    oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.Capture.CaptureModule.InteropServices"));
                    break;
            }
        }

        public string GetTemplateName()
        {
            // Unknown, meaning no version was detected, reaches the default case and throws
            // InvalidOperationException.
            VBVersion eVBVersion = GetInstalledVBVersion();
            string strResult;
            switch (eVBVersion)
            {
                case VBVersion.VB2022:
                    strResult = "VB2022Template";
                    break;
                case VBVersion.VB2019:
                    strResult = "VB2019Template";
                    break;
                case VBVersion.VB2017:
                    strResult = "VB2017Template";
                    break;
                case VBVersion.VB2015:
                    strResult = "VB2015Template";
                    break;
                case VBVersion.VB2013:
                    strResult = "VB2013Template";
                    break;
                case VBVersion.VB2012:
                    strResult = "VB2012Template";
                    break;
                case VBVersion.VB2010:
                    strResult = "VB2010Template";
                    break;
                case VBVersion.VB2008:
                    strResult = "VB2008Template";
                    break;
                case VBVersion.VB2005:
                    strResult = "VB2005Template";
                    break;
                default:
                    throw new InvalidOperationException();
            }
            return strResult;
        }

        public string ImportKeyword
        {
            get { return "Imports"; }
        }

        #endregion

        /// <summary>
        /// For 2017, 2019 and 2022 the version string is a regular expression for the setup API.
        /// For example, 16\.\d+(?:\.\d+|) matches "16.11.5". Older versions use plain strings such
        /// as "14.0". Either form is then formatted into the registry paths.
        /// </summary>
        private bool IsVbInstalled(VBVersion eVersion)
        {
            var strVersion = string.Empty;
            switch (eVersion)
            {
                case VBVersion.VB2022:
                    strVersion = @"17\.\d+(?:\.\d+|)";
                    break;
                case VBVersion.VB2019:
                    strVersion = @"16\.\d+(?:\.\d+|)";
                    break;
                case VBVersion.VB2017:
                    strVersion = @"15\.\d+(?:\.\d+|)";
                    break;
                case VBVersion.VB2015:
                    strVersion = "14.0";
                    break;
                case VBVersion.VB2013:
                    strVersion = "12.0";
                    break;
                case VBVersion.VB2012:
                    strVersion = "11.0";
                    break;
                case VBVersion.VB2010:
                    strVersion = "10.0";
                    break;
                case VBVersion.VB2008:
                    strVersion = "9.0";
                    break;
                case VBVersion.VB2005:
                    strVersion = "8.0";
                    break;
            }

            //
            // Starting with VS2017 all versions with custom setup
            // are installed as package for managed desktop.
            // See: https://stackoverflow.com/questions/43238389/registry-key-for-visual-studio-2017-ctp
            //
            if (VBVersion.VB2017 <= eVersion)
            {
                // By declaration order only VB2017, VB2019 and VB2022 reach this check. A false
                // answer does not end the probe; the registry checks below still run.
                if (NetScriptUtility.IsManagedDesktopPackageInstalled(strVersion))
                {
                    return true;
                }
            }

            object strPath = null;
            string strKey = string.Format(VB_ENCLOSURE, strVersion);
            // Registry.GetValue returns null when the key is absent and returns the null default
            // when the value is absent, so a null result covers both cases.
            var strData = Registry.GetValue(strKey, "ProductDir", strPath);
            if (null != strData)
            {
                // A full Visual Studio install counts only when the VB ProductDir value and the
                // version's InstallDir value are both present.
                strKey = string.Format(VB_INSTALL, strVersion);
                strData = Registry.GetValue(strKey, "InstallDir", strPath);
                if (null != strData)
                {
                    return true;
                }
            }

            // The two Express keys are checked independently; an InstallDir under either one
            // reports the version as installed.
            strKey = string.Format(VB_EXPRESS, strVersion);
            strData = Registry.GetValue(strKey, "InstallDir", strPath);
            if (null != strData)
            {
                return true;
            }

            strKey = string.Format(VB_WEBDEV_EXPRESS, strVersion);
            strData = Registry.GetValue(strKey, "InstallDir", strPath);
            if (null != strData)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Declaration order matters: the values rise from Unknown = 0 to VB2022, and
        /// IsVbInstalled's &lt;= comparison depends on it.
        /// </summary>
        private enum VBVersion
        {
            Unknown = 0,
            VB2005,
            VB2008,
            VB2010,
            VB2012,
            VB2013,
            VB2015,
            VB2017,
            VB2019,
            VB2022
        }

        /// <summary>
        /// Probes newest first and returns the first hit. With both 2019 and 2010 present, for
        /// example, the result is VB2019. It returns Unknown when no probe succeeds.
        /// </summary>
        private VBVersion GetInstalledVBVersion()
        {
            if (IsVbInstalled(VBVersion.VB2022))
            {
                return VBVersion.VB2022;
            }
            if (IsVbInstalled(VBVersion.VB2019))
            {
                return VBVersion.VB2019;
            }
            if (IsVbInstalled(VBVersion.VB2017))
            {
                return VBVersion.VB2017;
            }
            if (IsVbInstalled(VBVersion.VB2015))
            {
                return VBVersion.VB2015;
            }
            if (IsVbInstalled(VBVersion.VB2013))
            {
                return VBVersion.VB2013;
            }
            if (IsVbInstalled(VBVersion.VB2012))
            {
                return VBVersion.VB2012;
            }
            if (IsVbInstalled(VBVersion.VB2010))
            {
                return VBVersion.VB2010;
            }
            if (IsVbInstalled(VBVersion.VB2008))
            {
                return VBVersion.VB2008;
            }
            if (IsVbInstalled(VBVersion.VB2005))
            {
                return VBVersion.VB2005;
            }
            return VBVersion.Unknown;
        }
    }
}
