/*
 * Defines the WCF contract that a license client calls on the license server.
 * GetLicSrvKeyWithException fills in a server key and a boot Guid for a host and name through ref
 * parameters. ExecuteWithException and GetLicenseInfo take a key and boot Guid of the same types,
 * along with an integer operation code and an object argument array. These three calls report
 * errors through a ref SALicSrvExceptionWcf, while Execute2 declares that type as a WCF fault. The
 * ServiceKnownType list names the concrete types that the object-typed arguments and results may
 * carry.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using ACLicInf;

namespace Galtarix.SAL.Inf
{
    [System.Reflection.Obfuscation( Exclude = true )]
    [ServiceContract( Namespace = "http://Server.SAL.Galtarix.com" )]
    [ServiceKnownType( typeof( string[] ) )]
    [ServiceKnownType( typeof( byte[][] ) )]
    [ServiceKnownType( typeof( int[] ) )]
    [ServiceKnownType( typeof( byte[] ) )]
    [ServiceKnownType( typeof( ServerData ) )]
    [ServiceKnownType( typeof( Exception ) )]
    [ServiceKnownType( typeof( System.Collections.Generic.Dictionary<int, string> ) )]
    [ServiceKnownType( typeof( SALicSrvException ) )]
    public interface ISALicInterface
    {
        [OperationContract]
        Guid Ping();

        [OperationContract]
        void GetLicSrvKeyWithException( string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid,
            ref SALicSrvExceptionWcf ex );

        [OperationContract]
        void ExecuteWithException( long lLicServerKey, Guid oBootGuid, int eOperation, Object[] oArgArray,
            ref Object oReturn, ref Object[] oRefArgArray, ref SALicSrvExceptionWcf ex );

        [OperationContract]
        void GetLicenseInfo( long lLicServerKey, Guid oBootGuid, int eOperation, Object[] oArgArray,
            ref object oReturn, ref Object[] oRefArgArray, ref SALicenseInfo licInfo, ref SALicSrvExceptionWcf ex );

        /// <summary>
        /// Takes the host, name, key and boot Guid in one call, with the key and Guid passed by ref
        /// so the server can replace them. It returns its result directly instead of through a ref
        /// parameter.
        /// </summary>
        [OperationContract]
        [FaultContract( typeof( SALicSrvExceptionWcf ) )]
        object Execute2( string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid, DateTime clientDate,
                    LicOperationEnum eOperation, bool bDisposeConnection, Object[] oArgArray, ref Object[] oRefArgArray );

    }

}
