/*
 * A record of one license held by a connected station: station name, license ID and name, unit
 * count and station type. The values are set only by the constructor or by deserialization and are
 * exposed through getters. The DataMember Name values fix the wire element names. Renaming the
 * private fields therefore leaves the data contract unchanged, but changing a Name breaks
 * compatibility with the other side. [Serializable] also lets the same fields go through binary
 * serialization.
 */
using System;
using ACLicInf;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [Serializable]
    [System.Reflection.Obfuscation( Exclude = true )]
    [DataContract( Namespace = "http://Galtarix.SAL.Server/KnownTypes/1.0" )]
    public class SALicConnectedStationLicense : IConnectedStationLicense
    {
        [DataMember( Name = "Station" )]
        private string _station;
        [DataMember( Name = "LicenseId" )]
        private int _licenseId;
        [DataMember( Name = "LicenseName" )]
        private string _licenseName;
        [DataMember( Name = "Units" )]
        private long _units;
        [DataMember( Name = "Type" )]
        private ConnectedStationType _type;

        public SALicConnectedStationLicense( string station, int licenseId, string licenseName, long units, ConnectedStationType type )
        {
            _station        = station;
            _licenseId      = licenseId;
            _licenseName    = licenseName;
            _units          = units;
            _type           = type;
        }

        public string Station
        {
            get { return _station; }
        }
        public int LicenseId
        {
            get { return _licenseId; }
        }
        public string LicenseName
        {
            get { return _licenseName; }
        }
        public long Units
        {
            get { return _units; }
        }
        public ConnectedStationType Type
        {
            get { return _type; }
        }
    }
}
