/*
 * Carries one license activation record, serializable with DataContractSerializer because every
 * property is a data member. The setters are private, so outside the constructors and
 * deserialization only UpdateDatabaseProperties changes a value. That method lets a stored
 * activation take a fresh server time, but only when both records describe the same database.
 */
using System;
using System.Runtime.Serialization;

namespace Galtarix.Licensing.SharedData
{
    [DataContract]
    internal class LicenseActivationData
    {
        [DataMember]
        public Guid SystemActivationId { get; private set; }

        [DataMember]
        public string TenantCode { get; private set; }

        [DataMember]
        public string DeploymentType { get; private set; }

        [DataMember]
        public DbEngineEditionEnum DbEngineEdition { get; private set; }

        [DataMember]
        public DbProductVersionEnum DbVersion { get; private set; }

        [DataMember]
        public string SerialNumber { get; private set; }

        [DataMember]
        public DateTime Updated { get; private set; }

        [DataMember]
        public int Version { get; private set; }

        [DataMember]
        public string ActivationCode { get; private set; }

        [DataMember]
        public string NamesCode { get; private set; }

        [DataMember]
        public Guid ActivationId { get; private set; }

        [DataMember]
        public string DbServerName { get; private set; }

        [DataMember]
        public string DbName { get; private set; }

        [DataMember]
        public DateTime DbServerDateTime { get; private set; }

        /// <summary>
        /// Implicit values run from 0 through 5 in declaration order, so inserting a member shifts
        /// every later value.
        /// </summary>
        internal enum DbEngineEditionEnum
        {
            Unknown,
            PersonalOrDesktopEngine,
            Standard,
            Enterprise,
            Express,
            SqlAzure
        }

        /// <summary>
        /// Values are set explicitly, so adding members does not shift the existing ones.
        /// </summary>
        internal enum DbProductVersionEnum
        {
            Unknown = 0,
            SqlServer2008 = 10,
            SqlServer2012 = 11
        }

        /// <summary>
        /// Leaves every property at its default: empty Guids, null strings, Unknown enums,
        /// DateTime.MinValue and 0.
        /// </summary>
        public LicenseActivationData()
        {
        }

        public LicenseActivationData(Guid systemActivationId, string tenantCode, string deploymentType, string dbServerName, string dbName, DateTime dbServerDateTime, DbEngineEditionEnum dbEngineEdition, DbProductVersionEnum dbVersion, string serialNumber, DateTime updated, int version, string activationCode, Guid activationId, string namesCode)
        {
            SystemActivationId = systemActivationId;
            TenantCode = tenantCode;
            DeploymentType = deploymentType;
            DbServerName = dbServerName;
            DbName = dbName;
            DbServerDateTime = dbServerDateTime;
            DbEngineEdition = dbEngineEdition;
            DbVersion = dbVersion;
            SerialNumber = serialNumber;
            Updated = updated;
            Version = version;
            ActivationCode = activationCode;
            ActivationId = activationId;
            NamesCode = namesCode;
        }

        /// <summary>
        /// Copies only DbServerDateTime from the argument, and only when the engine edition,
        /// database name, server name and version all match; otherwise it returns false and changes
        /// nothing. The string checks are ordinal and case-sensitive, so server names SQL01 and
        /// sql01 count as different. The argument must not be null.
        /// </summary>
        internal bool UpdateDatabaseProperties(LicenseActivationData databaseLicenseActivation)
        {
            if (DbEngineEdition != databaseLicenseActivation.DbEngineEdition || DbName != databaseLicenseActivation.DbName || DbServerName != databaseLicenseActivation.DbServerName || DbVersion != databaseLicenseActivation.DbVersion)
            {
                return false;
            }
            DbServerDateTime = databaseLicenseActivation.DbServerDateTime;
            return true;
        }

        public override string ToString()
        {
            return string.Format(StringDecoder.Decode("ᓤᒙᓦᒉᓤᒚᓦᒉᓤᒛᓦᒉᓤᒜᓦ"), TenantCode, DeploymentType, SerialNumber, SystemActivationId);
        }
    }
}
