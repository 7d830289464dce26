/*
 * An expirable volume entry holding a maximum, a current amount and an expiry date. It is filled
 * once by the constructor, or by deserialization through the named DataMembers, and read through
 * getters. Nothing here checks that VolumeCurrent stays at or below VolumeMax.
 */
using System;
using ACLicInf;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [Serializable]
    [System.Reflection.Obfuscation( Exclude = true )]
    [DataContract( Namespace = "http://Galtarix.SAL.Server/KnownTypes/1.0" )]
    public class SALicExpirableVolume : IExpirableVolume
    {
        [DataMember( Name = "VolumeMax" )]
        private int m_nVolumeMax;
        [DataMember( Name = "Expires" )]
        private System.DateTime m_dtmExpires;
        [DataMember( Name = "VolumeCurrent" )]
        private int m_nVolumeCurrent;

        public SALicExpirableVolume( int nVolumeMax, System.DateTime dtExpires, int nVolumeCurrent )
	    {
		    m_nVolumeMax		= nVolumeMax;
		    m_dtmExpires		= dtExpires;
            m_nVolumeCurrent    = nVolumeCurrent;
	    }
	    public int VolumeMax
	    {
		    get{ return m_nVolumeMax; }
	    }
	    public System.DateTime Expires
	    {
		    get{ return m_dtmExpires; }
	    }
	    public int VolumeCurrent
	    {
		    get{ return m_nVolumeCurrent; }
	    }
    }
}
