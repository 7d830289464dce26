using System;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Soap;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;
using Galtarix.SAL.Inf;

namespace Galtarix.SAL.Common
{
    // Takes an object and converts it to a soap format byte array for transfer across
    // the network
    internal class SALicObjectSerializer
    {
        // used to convert .net 4.0 licensing types to RENLETEC 4.3 licensing types
        public const string SALicInterfaceTypeFullName = "Galtarix.SAL.Server.SALicInterface";

        /// <summary>
        /// Converts the object into a soap format byte array
        /// </summary>
        /// <param name="oObject"></param>
        /// <returns></returns>
        static internal byte[] SerializeObject(object oObject)
        {
            byte[] barrSerialize = null;

            // Create the formatter
            SoapFormatter soapFormatter = new SoapFormatter();

            // This acts as the destination for the formatter to send messages to
            MemoryStream memStream = new MemoryStream();

            try
            {
                //Serialize the object into a soap format encoded byte array
                soapFormatter.Serialize(memStream, oObject);

                string ssoap = Encoding.UTF8.GetString(memStream.GetBuffer(), 0, (int)memStream.Length);

                // for backwards compatibility with the 4.3 product, modify the serialized
                // object to use designers that existed and matched the same behavior in the
                // 4.3 AspectCompressionManager licensing dll.
                ssoap = Regex.Replace(ssoap, "/Galtarix.SAL.Inf/DORDERENLicSrvInf%2C%20Version%3D.*%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D2a06c44ecf114f0f",
                    "/Galtarix.RENLETEC.ACLicSrv/ACLicSrv%2C%20Version%3D6.0.0.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D2a06c44ecf114f0f");

                ssoap = Regex.Replace(ssoap, "/ACLicInf/ACLicInf%2C%20Version%3D.*%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D2a06c44ecf114f0f",
                    "/ACLicInf/ACLicInf%2C%20Version%3D6.0.0.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D2a06c44ecf114f0f");

                ssoap = ssoap.Replace("/Galtarix.SAL.Common/FenleZa%2C%20Version%3D1.0.0.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D2a06c44ecf114f0f",
                    "/Galtarix.RENLETEC.Error/ACLog%2C%20Version%3D6.0.0.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D2a06c44ecf114f0f");

                ssoap = ssoap.Replace(typeof(SALicSrvException).FullName, "Galtarix.RENLETEC.ACLicSrv.LicSrvException");
                ssoap = ssoap.Replace(typeof(SALicenseInfo).FullName, "Galtarix.RENLETEC.ACLicSrv.LicenseInfo");
                ssoap = ssoap.Replace(typeof(SAException).FullName, "Galtarix.RENLETEC.Error.DorvolinException");
                ssoap = ssoap.Replace(SALicInterfaceTypeFullName, "Galtarix.RENLETEC.ACLicSrv.LicInterface");

                ssoap = ssoap.Replace(":SALicSrvException", ":LicSrvException");
                ssoap = ssoap.Replace(":SALicenseInfo", ":LicenseInfo");
                ssoap = ssoap.Replace(":SAException", ":DorvolinException");
                ssoap = ssoap.Replace(":SALicInterface", ":LicInterface");


                // retrieve the encoded byte array of the serialized object, and store the result in barrSerialize
                barrSerialize = Encoding.UTF8.GetBytes(ssoap);

            }
            finally
            {
                // cleanup after the serializer
                memStream.Flush();
                memStream.Close();
            }

            return barrSerialize;
        }

        /// <summary>
        /// Converts the SOAP format byte array back into an object.  The
        /// object must be marked with the [Serializable()] attribute which
        /// tells the .Net runtime libraries what members to serialize and what
        /// to ignore.
        /// </summary>
        /// <param name="byArr"></param>
        /// <returns></returns>
        static internal object DeserializeObject(byte[] byArr)
        {
            object objRetVal = null;

            // Create the formatter
            IFormatter formatter = new SoapFormatter();

            // Create and assign a custom binder to handle deserialization of specialized
            // data types.
            formatter.Binder = new LicensingDeserializationBinder();

            // Create a memstream from the soap format byte array
            MemoryStream memStream = new MemoryStream(byArr);

            try
            {
                // Deserialize the object from the memorystream
                objRetVal = formatter.Deserialize(memStream);
            }
            catch (Exception ex)
            {
                SAEventLogger.WriteErrorToEventLog(ex.Message + "\n" + ex.StackTrace);
                throw;
            }
            finally
            {
                // Cleanup after the deserializer
                memStream.Close();
            }

            return objRetVal;
        }
    }
}
