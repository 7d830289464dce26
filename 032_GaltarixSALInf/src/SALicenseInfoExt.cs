/*
 * Extends SALicenseInfo with a non-expirable absolute volume, given as a maximum and a current
 * amount, and an array of expirable volumes. The first twelve constructor arguments pass unchanged
 * to the base. The inherited GetAvailableVolume reads only the base fields, so these extra volumes
 * do not affect its result. The array is kept and returned as the same reference, so a change made
 * to its elements through ExpirableVolumes is seen by every holder of this object.
 */
using System;
using ACLicInf;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [Serializable]
    [System.Reflection.Obfuscation( Exclude = true )]
    [DataContract( Namespace = "http://Galtarix.SAL.Server/KnownTypes/1.0" )]
    public class SALicenseInfoExt : SALicenseInfo, ILicenseInfoExt
    {
	    [DataMember( Name = "NonExpirableAbsoluteVolumeMax" )]
    	private int							m_nNonExpirableAbsoluteVolumeMax;
	    [DataMember( Name = "NonExpirableAbsoluteVolumeCurrent" )]
        private int							m_nNonExpirableAbsoluteVolumeCurrent;
	    /// <summary>
	    /// The member is typed as an interface. For DataContract serialization, the concrete
	    /// element types, such as SALicExpirableVolume, must therefore be made known to the
	    /// serializer.
	    /// </summary>
	    [DataMember( Name = "ExpirableVolumes" )]
        private IExpirableVolume[]		m_arrExpirableVolumes;

	    public SALicenseInfoExt( int id, String name, int featureCountMax, int periodicVolumeTime, 
		    int periodicVolumeMax, int absoluteVolumeMax, DateTime expires, int featureCountCurrent, 
		    int periodicVolumeCurrent, DateTime periodStart, int absoluteVolumeCurrent, bool bSystemLicense,
		    int NonExpirableAbsoluteVolumeMax, 
		    int	NonExpirableAbsoluteVolumeCurrent,
		    IExpirableVolume[]				arr ) :
            base( id, name, featureCountMax, periodicVolumeTime,
                 periodicVolumeMax, absoluteVolumeMax, expires, featureCountCurrent,
                 periodicVolumeCurrent, periodStart, absoluteVolumeCurrent, bSystemLicense )
	    {
		    m_nNonExpirableAbsoluteVolumeMax		= NonExpirableAbsoluteVolumeMax;
		    m_nNonExpirableAbsoluteVolumeCurrent	= NonExpirableAbsoluteVolumeCurrent;
		    m_arrExpirableVolumes					= arr;
	    }
	    public int					NonExpirableAbsoluteVolumeMax
	    {
		    get{ return m_nNonExpirableAbsoluteVolumeMax; }
	    }
        public int					NonExpirableAbsoluteVolumeCurrent
	    {
		    get{ return m_nNonExpirableAbsoluteVolumeCurrent; }
	    }
	    public IExpirableVolume[]	ExpirableVolumes
	    {
		    get{ return m_arrExpirableVolumes; }
	    }
    }
}
