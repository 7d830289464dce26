/*
 * COM-visible facade whose Format and Validate methods each pack their arguments into an object
 * array and forward them by name to a non-public FieldScript method found through reflection.
 * InvokeMethod copies the array's first slot back into the caller's ref string and returns the
 * reflected method's bool result. A separate internal static helper walks the Visual Studio
 * instances reported by the setup configuration COM API. It reports whether any installation
 * version matches a regular expression.
 */
using System;
using System.Text.RegularExpressions;
using System.Reflection;

using Microsoft.VisualStudio.Setup.Configuration;

using Galtarix.RENLETEC.Interop;
using Galtarix.AscentCapture.Scripting;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    [Guid("4B686FE5-4CF3-4fb1-8834-0B217D8A5A3C")]
    [ProgId("NetScript.NetScriptUtility")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComDefaultInterface(typeof(INetScriptUtility))]
    [ComVisible(true)]
    public class NetScriptUtility : INetScriptUtility
    {
        /// <summary>
        /// Arguments are packed in the target's parameter order, value first, so the reflected
        /// FormatDecimal receives value, precision and scale in that sequence.
        /// </summary>
        public bool FormatDecimal(ref string strValue, int nPrecision, int nScale)
        {
            object[] oParams = { strValue, nPrecision, nScale };
            return InvokeMethod("FormatDecimal", oParams, ref strValue);
        }

        public bool FormatDouble(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("FormatDouble", oParams, ref strValue);
        }

        public bool FormatReal(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("FormatReal", oParams, ref strValue);
        }

        public bool FormatInteger(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("FormatInteger", oParams, ref strValue);
        }

        public bool FormatSmallInteger(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("FormatSmallInteger", oParams, ref strValue);
        }

        public bool FormatDate(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("FormatDate", oParams, ref strValue);
        }

        public bool FormatTime(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("FormatTime", oParams, ref strValue);
        }

        /// <summary>
        /// Same packing as FormatDecimal; the reflected ValidateDecimal receives the value followed
        /// by precision and scale.
        /// </summary>
        public bool ValidateDecimal(ref string strValue, int nPrecision, int nScale)
        {
            object[] oParams = { strValue, nPrecision, nScale };
            return InvokeMethod("ValidateDecimal", oParams, ref strValue);
        }

        public bool ValidateDouble(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("ValidateDouble", oParams, ref strValue);
        }

        public bool ValidateReal(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("ValidateReal", oParams, ref strValue);
        }

        public bool ValidateInteger(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("ValidateInteger", oParams, ref strValue);
        }

        public bool ValidateSmallInteger(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("ValidateSmallInteger", oParams, ref strValue);
        }

        public bool ValidateDate(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("ValidateDate", oParams, ref strValue);
        }

        public bool ValidateTime(ref string strValue)
        {
            object[] oParams = { strValue };
            return InvokeMethod("ValidateTime", oParams, ref strValue);
        }

        /// <summary>
        /// The maximum length rides in the second slot after the value.
        /// </summary>
        public bool ValidateVarChar(ref string strValue, int nMaxLength)
        {
            object[] oParams = {strValue, nMaxLength};
            return InvokeMethod("ValidateVarChar", oParams, ref strValue);
        }

        /// <summary>
        /// Resolves the method by name only, searching instance and static non-public members of
        /// FieldScript. With no parameter types given, GetMethod throws AmbiguousMatchException if
        /// several overloads share the name.
        /// </summary>
        private bool InvokeMethod(string strMethodName, object[] oParams, ref string strValue)
        {
            Type oType = typeof(FieldScript);
            MethodInfo oInfo = oType.GetMethod(strMethodName, BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic);
            // The result is unboxed straight to bool, so the target must return bool or an
            // InvalidCastException follows.
            var bResult = (bool)oInfo.Invoke(oType, oParams);
            // Reflection writes by-ref results back into the argument array, so slot 0 holds the
            // value as the target left it. For example, if the target turns "1.5" into "1.50", the
            // caller's string becomes "1.50", whether the result is true or false.
            strValue = (string)oParams[0];
            return bResult;
        }

        /// <summary>
        /// strVSVersion is a regular expression, not a literal, and IsMatch searches anywhere in
        /// the version text. For example, the pattern 17\.\d+(?:\.\d+|) matches an installation
        /// version such as "17.4.33103". An invalid pattern throws inside the try and is caught.
        /// </summary>
        internal static bool IsManagedDesktopPackageInstalled(string strVSVersion)
        {
            bool bIsInstalled = false;
            try
            {
                var oRe = new Regex(strVSVersion);
                // Creates the setup configuration COM object from its class id; the cast to
                // SetupConfiguration throws if the created object is not of that type.
                var eInstanceType = Type.GetTypeFromCLSID(new Guid("177F0C4A-1CD3-4DE7-A32C-71DBBB9FA36D"));
                var oSetupConf2 = (SetupConfiguration)Activator.CreateInstance(eInstanceType);
                // Each COM object is handed to a ComDisposer in its own using block, so Dispose
                // runs as each block exits, innermost first, even when an exception escapes.
                using (new ComDisposer(oSetupConf2))
                {
                    ISetupConfiguration2 oSetupConfCast = oSetupConf2;
                    using (new ComDisposer(oSetupConfCast))
                    {
                        // The same object is used through its ISetupConfiguration2 interface to
                        // obtain the instance enumerator.
                        IEnumSetupInstances oEnumInstances = oSetupConfCast.EnumAllInstances();
                        using (new ComDisposer(oEnumInstances))
                        {
                            int nFetched=0;
                            // Instances are fetched one at a time into a one-slot array; nFetched
                            // drops to 0 once the enumerator is exhausted, which ends the
                            // do-while.
                            ISetupInstance[] oInstances = new ISetupInstance[1];
                            do
                            {
                                oEnumInstances.Next(1, oInstances, out nFetched);
                                if (nFetched > 0)
                                {
                                    var oInstance = oInstances[0];
                                    using (new ComDisposer(oInstance))
                                    {
                                        var strVersion = oInstance.GetInstallationVersion();
                                        if (oRe.IsMatch(strVersion))
                                        {
                                            bIsInstalled = true;
                                            // Stops at the first matching instance; the
                                            // surrounding using blocks still dispose the current
                                            // instance, the enumerator and the configuration.
                                            break;
                                        }
                                    }
                                }
                            }
                            while (nFetched > 0);
                        }
                    } // using (new ComDisposer(oSetupConfCast))
                } // using (new ComDisposer(oSetupConf2))
            }
            catch (Exception eTest)
            {
                if (!(eTest is COMException))
                {

                }
            }
            // False when no instance matched or when any exception was thrown before a match was
            // found, for example a missing setup COM class.
            return bIsInstalled;
        }
    }
}
