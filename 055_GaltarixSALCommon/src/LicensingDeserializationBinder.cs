using System;
using System.Runtime.Serialization;
using Galtarix.SAL.Inf;
using Galtarix.SAL.Server;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Maps the legacy type names that SALicObjectSerializer writes (LicSrvException, LicenseInfo
    /// and its Ext forms, DorvolinException, LicInterface, under the legacy namespace or under the
    /// current one) back to the current types. Other names bind as usual.
    /// </summary>
    internal class LicensingDeserializationBinder : SerializationBinder
    {
        private static readonly Type[] sm_aTypes =
        {
            typeof(SALicSrvException), typeof(SALicenseInfo), typeof(SALicenseInfoExt), typeof(SALicenseInfoExtV2),
            typeof(SAException), typeof(SALicInterface)
        };

        public override Type BindToType(string assemblyName, string typeName)
        {
            int nDot = typeName.LastIndexOf('.');
            string strNamespace = nDot < 0 ? string.Empty : typeName.Substring(0, nDot);
            string strName = typeName.Substring(nDot + 1);
            foreach (Type oType in sm_aTypes)
            {
                string strLegacyName = oType == typeof(SAException) ? "DorvolinException" : oType.Name.Substring(2);
                string strLegacyNamespace = oType == typeof(SAException) ? "Galtarix.RENLETEC.Error" : "Galtarix.RENLETEC.ACLicSrv";
                if (strName == strLegacyName && (strNamespace == strLegacyNamespace || strNamespace == oType.Namespace))
                {
                    return oType;
                }
            }
            return null;
        }
    }
}
