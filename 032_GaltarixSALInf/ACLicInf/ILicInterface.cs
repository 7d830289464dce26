using System;

namespace ACLicInf
{
    /// <summary>
    /// The licence server's legacy (.NET Remoting) interface. Errors come back as a serialized
    /// exception; null means success.
    /// </summary>
    public interface ILicInterface
    {
        Guid Ping();

        byte[] GetLicSrvKey(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid);

        byte[] Execute(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation,
                       object[] oArgArray, ref object oReturn, ref object[] oRefArgArray);
    }
}
