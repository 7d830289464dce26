/*
 * A snapshot of one license's limits and usage: feature count, periodic volume with its period
 * length and start, absolute volume, expiry date and a system flag. A negative maximum means that
 * kind of limit does not apply. IsFeatureLicense and IsVolumeLicense test for a maximum of zero or
 * more. GetAvailableVolume adds up the remaining periodic and absolute volume, or returns -1 when
 * neither volume limit applies. All values come from the constructor, and the class only reads
 * them.
 */
using System;
using ACLicInf;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [Serializable]
    [System.Reflection.Obfuscation( Exclude = true )]
    [DataContract( Namespace = "http://Galtarix.SAL.Server/KnownTypes/1.0" )]
    public class SALicenseInfo : ILicenseInfo
    {
        [DataMember( Name = "ID" )]
        private int m_nID;
        [DataMember( Name = "Name" )]
        private String m_strName;
        [DataMember( Name = "FeatureCountMax" )]
        private int m_nFeatureCountMax;
        /// <summary>
        /// Stored and exposed as given. No calculation in this class uses it, and the class assigns
        /// it no unit.
        /// </summary>
        [DataMember( Name = "PeriodicVolumeTime" )]
        private int m_nPeriodicVolumeTime;
        [DataMember( Name = "PeriodicVolumeMax" )]
        private int m_nPeriodicVolumeMax;
        [DataMember( Name = "AbsoluteVolumeMax" )]
        private int m_nAbsoluteVolumeMax;
        [DataMember( Name = "Expires" )]
        private System.DateTime m_dtmExpires;
        [DataMember( Name = "FeatureCountCurrent" )]
        private int m_nFeatureCountCurrent;
        [DataMember( Name = "PeriodicVolumeCurrent" )]
        private int m_nPeriodicVolumeCurrent;
        [DataMember( Name = "PeriodStart" )]
        private System.DateTime m_dtmPeriodStart;
        [DataMember( Name = "AbsoluteVolumeCurrent" )]
        private int m_nAbsoluteVolumeCurrent;
        [DataMember( Name = "SystemLicense" )]
        private bool m_bSystemLicense;

        /// <summary>
        /// Nothing is validated, so current values may exceed their maximums and the dates can be
        /// in any order.
        /// </summary>
        public SALicenseInfo(int id, string name, int featureCountMax, int periodicVolumeTime, int periodicVolumeMax, int absoluteVolumeMax, System.DateTime expires, int featureCountCurrent, int periodicVolumeCurrent, System.DateTime periodStart, int absoluteVolumeCurrent, bool bSystemLicense)
        {
            m_nID                   = id;
            m_strName               = name;
            m_nFeatureCountMax      = featureCountMax;
            m_nPeriodicVolumeTime   = periodicVolumeTime;
            m_nPeriodicVolumeMax    = periodicVolumeMax;
            m_nAbsoluteVolumeMax    = absoluteVolumeMax;
            m_dtmExpires            = expires;
            m_nFeatureCountCurrent  = featureCountCurrent;
            m_nPeriodicVolumeCurrent= periodicVolumeCurrent;
            m_dtmPeriodStart        = periodStart;
            m_nAbsoluteVolumeCurrent= absoluteVolumeCurrent;
            m_bSystemLicense        = bSystemLicense;
        }

        public int              ID { get { return m_nID; } }
        public String           Name { get { return m_strName; } }
        public int              FeatureCountMax
        {
            get { return m_nFeatureCountMax; }
        }
        public int              PeriodicVolumeTime
        {
            get { return m_nPeriodicVolumeTime; }
        }
        public int              PeriodicVolumeMax
        {
            get { return m_nPeriodicVolumeMax; }
        }
        public int              AbsoluteVolumeMax
        {
            get { return m_nAbsoluteVolumeMax; }
        }
        public System.DateTime  Expires
        {
            get { return m_dtmExpires; }
        }
        public int              FeatureCountCurrent
        {
            get { return m_nFeatureCountCurrent; }
        }
        public int              PeriodicVolumeCurrent
        {
            get { return m_nPeriodicVolumeCurrent; }
        }
        public System.DateTime  PeriodStart
        {
            get { return m_dtmPeriodStart; }
        }
        public int              AbsoluteVolumeCurrent
        {
            get { return m_nAbsoluteVolumeCurrent; }
        }

        public bool IsVolumeLicense()
        {
            // Either limit is enough. For example, a periodic max of -1 with an absolute max of 0
            // counts as a volume license.
            return m_nPeriodicVolumeMax >= 0 || m_nAbsoluteVolumeMax >= 0;
        }
        public bool IsFeatureLicense()
        {
            return m_nFeatureCountMax >= 0;
        }
        /// <summary>
        /// Example: a periodic max of 100 with current 30 gives 70. An absolute max of 50 with
        /// current 60 adds -10, so the result is 60. A limit with a negative maximum is skipped, so
        /// with only the periodic limit the result would be 70. The result can be negative,
        /// including -1, when usage exceeds the maximums.
        /// </summary>
        public int GetAvailableVolume()
        {
            if (IsVolumeLicense())
            {
                int nRetVal = 0;
                // Assigned rather than added, because this is the first term and nRetVal starts at
                // 0.
                if (m_nPeriodicVolumeMax >= 0)
                {
                    nRetVal = m_nPeriodicVolumeMax - m_nPeriodicVolumeCurrent;
                }
                if (m_nAbsoluteVolumeMax >= 0)
                {
                    nRetVal += m_nAbsoluteVolumeMax - m_nAbsoluteVolumeCurrent;
                }
                return nRetVal;
            }
            else
            {
                return -1;
            }
        }
        public bool IsSystemLicense()
        {
            return m_bSystemLicense;
        }
    }
}
