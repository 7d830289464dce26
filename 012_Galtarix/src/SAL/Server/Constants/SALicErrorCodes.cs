/*
 * Defines one integer-backed enum of licensing status codes, split into numeric bands: utility
 * codes from 5000, activation codes from 6000, client codes from 7000, and server codes from 8000
 * to 9999. The server band holds a dongle sub-band at 8500 to 8599 and more server codes from
 * 9000. Paired Min/Max and First/Last members mark each band's bounds and share values with
 * ordinary codes, so a raw value can be classified by comparing it against those bounds.
 */
namespace Galtarix.SAL.Server.Constants
{
	public enum SALicErrorCodes
	{
		/// <summary>
		/// These bounds span 5000 to 5999; for example, 5004 satisfies MinLicUtilityErr &lt;= code
		/// &lt;= MaxLicUtilityErr and so is a utility code.
		/// </summary>
		MinLicUtilityErr = 5000,
		MaxLicUtilityErr = 5999,

		/// <summary>
		/// Shares 5000 with MinLicUtilityErr, so Enum.ToString or Enum.GetName on 5000 may return
		/// either name, and a switch cannot list both as separate case labels.
		/// </summary>
		UtilActivateAPIFailure = 5000,
		UtilBadActivationCode = 5001,
		UtilWebServerGeneralErr = 5002,
		UtilWebOkActivationFailed = 5003,
		UtilRefreshError = 5004,
		UtilFlushError = 5005,
		UtilNoDongleError = 5006,
		UtilNoSerialNumberError = 5007,
		UtilNoProductCodeError = 5008,
		UtilNoMachineIDError = 5009,

		/// <summary>
		/// Only the lower bound is declared here; MaxActivationError follows the last activation
		/// code, which makes the band 6000 to 6999.
		/// </summary>
		MinActivationError = 6000,

		ActivationComErr = 6000,
		ActivationUnknown = 6001,
		ActivationInvalidProductCode = 6002,
		ActivationAlreadyActivated = 6003,
		ActivationSoftwareLicensingFailed = 6004,
		ActivationInvalidACVersion = 6005,
		ActivationInvalidMachineID = 6006,
		ActivationInvalidSerialNumber = 6007,
		/// <summary>
		/// Values 6008 to 6011 are not assigned, so Enum.IsDefined returns false for them even
		/// though they lie in the activation band.
		/// </summary>
		AdditiveActivationsUnmatchedSerialNumbersAndProductCodes = 6012,
		AdditiveActivationFailed = 6013,
		ActivationCanceledByUser = 6014,
		ActivationNotSupportByProxy = 6015,

		MaxActivationError = 6999,

		MinClientError = 7000,
		MaxClientError = 7999,

		ClientComErr = 7000,
		ClientUnknown = 7001,
		ClientBadOp = 7002,
		ClientBadDate = 7003,
		ClientNoServer = 7004,
		ClientAsmNotFound = 7005,
		ClientOneServerAtRemote = 7006,
		ClientNoExplicitServer = 7007,
		ClientMultiInstancesNoEnterprise = 7008,
		ClientRemoteBackupNoEnterprise = 7009,
		ClientProtocolNotSupported = 7010,
		ClientNoServerConfig = 7011,
		ClientDbUnknown = 7012,

		/// <summary>
		/// The server band is the widest, 8000 to 9999, and contains the plain server codes, the
		/// SP_ codes from 8500 and the Server-prefixed codes from 9000; a range test on these two
		/// bounds alone cannot tell those groups apart.
		/// </summary>
		MinServerError = 8000,
		MaxServerError = 9999,

		/// <summary>
		/// No member takes 8000 itself; the numbered server codes start at 8001.
		/// </summary>
		NoFeatures = 8001,
		NoVolume = 8002,
		Expired = 8003,
		BadPeriod = 8004,
		Unknown = 8005,
		System = 8006,
		NullPtr = 8007,
		NotInit = 8008,
		BadID = 8009,
		NoLicense = 8010,
		BadIndex = 8011,
		Shutdown = 8012,
		BadLicLine = 8013,
		LowFeature = 8014,
		LowVolume = 8015,
		NoRemoteLic = 8016,
		DupLicLine = 8017,
		ClientChallenge = 8018,
		RemoteOnCentral = 8019,
		CentralOnRemote = 8020,
		BadSerialNumber = 8021,
		WrongSerialNumber = 8022,
		NoHeader = 8023,
		NoEvalUsage = 8024,
		FeatureVolume = 8025,
		NoVolumeAct = 8026,
		BadEval = 8027,
		NotVolumeLic = 8028,
		NoVolumeSync = 8029,
		VolumeSyncPeriod = 8030,
		VolumeInLic = 8031,
		LicInVolume = 8032,
		NoCheckOut = 8033,
		LicNotFound = 8034,
		NoRoomToAdd = 8035,
		DongleRead = 8036,
		DongleWrite = 8037,
		DongleFindFirstUnit = 8038,
		FindNextUnit = 8039,
		DongleInit = 8040,
		BadName = 8041,
		NoLicensesAllowed = 8042,
		NotStandAlone = 8043,
		NotFeatureLic = 8044,
		Registry = 8045,
		RegistryType = 8046,
		CryptAcquireContext = 8047,
		CryptEncrypt = 8048,
		CryptDecrypt = 8049,
		CryptCreateHash = 8050,
		CryptHashData = 8051,
		CryptDeriveKey = 8052,
		BadSignature = 8053,
		NoGuidSpaces = 8054,
		BadRemoteSite = 8055,
		BadTempLic = 8056,
		NoLicExpire = 8057,
		InvalidVolumeLic = 8058,
		NoEvalTemp = 8059,
		ExpiredCode = 8060,
		ReadFile = 8061,
		WriteFile = 8062,
		ExpireToFar = 8063,
		DateRollback = 8064,
		VolumeMissing = 8065,
		BadUnlockCode = 8066,
		ExpireSoon = 8067,
		BadDate = 8068,
		ExceedTotalVolume = 8069,
		ExpireSoonRemote = 8070,
		ExpiredRemote = 8071,
		BadRemoteLic = 8072,
		NoActOnRemote = 8073,
		BadLocalFeatureCount = 8074,
		NoFeaturesACIS = 8075,
		NoVolumeACIS = 8076,
		LowFeatureACIS = 8077,
		SiteSwitchNoLicense = 8078,
		SiteSwitchNoVolume = 8079,
		BadVersionActivation = 8080,
		NoVersionLicense = 8081,
		/// <summary>
		/// 8082 and 8084 are skipped, so the server codes are not contiguous.
		/// </summary>
		NoGuidColons = 8083,
		CryptGetHashParam = 8085,
		SyncVolume = 8086,

		MissingMachineID = 8087,
		MismatchedMachineID = 8088,
		AlreadyActivated = 8089,
		VolumeSyncLimitExceeded = 8090,
		BadVolumeDate = 8091,
		RemoteResetNotSupported = 8092,

		AdditiveActivationDoesNotSupportHardware = 8093,
		AdditiveActivationDupSerialNumber = 8094,
		AdditiveActivationDupVersion = 8095,
		AdditiveActivationDupVolumeLicenses = 8096,
		AdditiveActivationNotSupported = 8097,
		ActivationIdChanged = 8098,
		NoReserve = 8099,
		InternalError = 8100,
		/// <summary>
		/// These two sit at 8400 and 8401, inside the server band, so a bound check counts them
		/// with the server codes.
		/// </summary>
		ServerStarted = 8400,
		ServerStopped = 8401,
		
		/// <summary>
		/// FirstDongleErr and LastDongleErr bound 8500 to 8599; FirstDongleErr shares its value
		/// with SP_SUCCESS, so the same name-lookup ambiguity applies to 8500.
		/// </summary>
		FirstDongleErr = 8500,
		SP_SUCCESS = 8500,
		SP_INVALID_FUNCTION_CODE = 8501,
		SP_INVALID_PACKET = 8502,
		SP_UNIT_NOT_FOUND = 8503,
		SP_ACCESS_DENIED = 8504,
		SP_INVALID_MEMORY_ADDRESS = 8505,
		SP_INVALID_ACCESS_CODE = 8506,
		SP_PORT_IS_BUSY = 8507,
		SP_WRITE_NOT_READY = 8508,
		SP_NO_PORT_FOUND = 8509,
		SP_ALREADY_ZERO = 8510,
		SP_DRIVER_OPEN_ERROR = 8511,
		SP_DRIVER_NOT_INSTALLED = 8512,
		SP_IO_COMMUNICATIONS_ERRO = 8513,
		SP_PACKET_TOO_SMALL = 8515,
		SP_INVALID_PARAMETER = 8516,
		SP_MEM_ACCESS_ERROR = 8517,
		SP_VERSION_NOT_SUPPORTED = 8518,
		SP_OS_NOT_SUPPORTED = 8519,
		SP_QUERY_TOO_LONG = 8520,
		SP_INVALID_COMMAND = 8521,
		SP_MEM_ALIGNMENT_ERROR = 8529,
		SP_DRIVER_IS_BUSY = 8530,
		SP_PORT_ALLOCATION_FAILURE = 8531,
		SP_PORT_RELEASE_FAILURE = 8532,
		SP_ACQUIRE_PORT_TIMEOUT = 8539,
		SP_SIGNAL_NOT_SUPPORTED = 8542,
		SP_UNKNOWN_MACHINE = 8544,
		SP_SYS_API_ERROR = 8545,
		SP_UNIT_IS_BUSY = 8546,
		SP_INVALID_PORT_TYPE = 8547,
		SP_INVALID_MACH_TYPE = 8548,
		SP_INVALID_IRQ_MASK = 8549,
		SP_INVALID_CONT_METHOD = 8550,
		SP_INVALID_PORT_FLAGS = 8551,
		SP_INVALID_LOG_PORT_CFG = 8552,
		SP_INVALID_OS_TYPE = 8553,
		SP_INVALID_LOG_PORT_NUM = 8554,
		SP_INVALID_ROUTER_FLGS = 8556,
		SP_INIT_NOT_CALLED = 8557,
		SP_DRVR_TYPE_NOT_SUPPORTED = 8558,
		SP_FAIL_ON_DRIVER_COMM = 8559,
		SP_SERVER_PROBABLY_NOT_UP = 8560,
		SP_UNKNOWN_HOST = 8561,
		SP_SENDTO_FAILED = 8562,
		SP_SOCKET_CREATION_FAILED = 8563,
		SP_NORESOURCES = 8564,
		SP_BROADCAST_NOT_SUPPORTED = 8565,
		SP_BAD_SERVER_MESSAGE = 8566,
		SP_NO_SERVER_RUNNING = 8567,
		SP_NO_NETWORK = 8568,
		SP_NO_SERVER_RESPONSE = 8569,
		SP_NO_LICENSE_AVAILABLE = 8570,
		SP_INVALID_LICENSE = 8571,
		SP_INVALID_OPERATION = 8572,
		SP_BUFFER_TOO_SMALL = 8573,
		SP_INTERNAL_ERROR = 8574,
		SP_PACKET_ALREADY_INITIALIZED = 8575,
		SP_PROTOCOL_NOT_INSTALLED = 8576,
		SP_DLL_NOT_FOUND = 8577,
		LastDongleErr = 8599,

		/// <summary>
		/// These codes lie above LastDongleErr but below MaxServerError, so they fall in the server
		/// band and outside the dongle band.
		/// </summary>
		ServerComErr = 9000,
		ServerUnknown = 9001,
		ServerACLicImp = 9002,
		ServerStandaloneRemoteNotAllowed = 9003,
		ServerInvalidConnection = 9004,
		ServerFirstConnection = 9005,
		ServerCitrixNoEnterprise = 9006,

	}
}
