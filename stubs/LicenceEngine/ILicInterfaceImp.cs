// Stands in for the licence engine (the COM library SALicImpLib): its main interface, with the members the licence server calls.
namespace Galtarix.SAL.SALicImpLib
{
    /// <summary>
    /// CLicInterfaceImp implements these calls member for member, so a member added here needs a
    /// matching one there. Its out arrays come back empty, and ref values are left unchanged or
    /// never reached because the call throws.
    /// </summary>
    public interface ILicInterfaceImp
    {
        void Activate(string strFingerprint);
        void BackgroundFlush();
        void CheckFeatureLicense(int nFeatureID, ref int nResult);
        void CheckForBackgroundException();
        void Dispose();
        int FindEquivalentLicenseInActivation(int nLicenseId);
        int GetActivationChecksum();
        int GetAscentSerialNumber();
        string GetCurrentCentralSiteGuid(ref int nResult);
        string GetCurrentRemoteSiteGuid(ref int nResult);
        string GetCurrentVolumeActivation(ref int nResult);
        string GetDisplayAscentSerialNumber();
        string GetExpireSoonWarning();
        int GetLastUnlockCode();
        string GetLastVolumeActivation();
        int GetLicenseCount();
        int GetLicenseEquivalencyID(int nLicenseId);
        CLicenseInfoImp GetLicenseInfoFromID(int nLicenseId);
        CLicenseInfoImp GetLicenseInfoFromIndex(int nIndex);
        void GetLicenseNames(out int[] ids, out string[] names);
        string GetMachineID();
        string GetProductCode();
        string GetRealDisplayAscentSerialNumber();
        string GetRemoteActivationCode(string strFingerprint, string strOemCode, ref int nServerChallenge);
        int GetRemoteClientCount();
        void GetRemoteClientFeature(string strFingerprint, string strOemCode, int nIndex, out int nFeature, out int nCurrentCount);
        int GetRemoteClientFeatureCount(string strFingerprint, string strOemCode);
        void GetRemoteClientInfo(int nSlot, ref string strFingerprint, ref string strOemCode, ref string strClientInfo);
        int GetRemoteClientVersion(string strFingerprint, string strOemCode);
        string GetSystemLicenseName(int nLicenseId);
        int GetVersion();
        bool HasLicense(int nFeatureID);
        bool IsEvaluationMode();
        void ReleaseClusteredFeatureLicenses(int nLicenseId, int nCount, ref int nResult);
        void ReleaseFeatureLicense(int nLicenseId);
        void RemoteCheckInFeatures(string strFingerprint, string strOemCode);
        void RemoteCheckOutFeature(string strFingerprint, string strOemCode, int nActivationCode, int nBackupActivationCode, ref int nBackupPeriod);
        void RequestFeatureLicense(int nLicenseId, ref int nResult);
        int RequestSharedFeatureLicenses(int nLicenseId, int nCount, ref int nResult, out int nRequested, out int nAvailable);
        void ResetRemoteBackupExpiration(int nServerTime, int nClientResponse);
        void SetAllRemoteSitesFeatures(string strFingerprint, string strOemCode, ref string strIds, ref int nResult);
        void SetLicenseName(int nLicenseId, string strName);
        void SetRemoteActivationCode(string strCode, int nClientChallenge, int nClientResponse);
        void SetRemoteBackupActivationCode(string strCode, int nServerChallenge, int nClientResponse);
        void SetRemoteClientInfo(string strFingerprint, string strOemCode, string strClientInfo);
        void SetVolumeActivation(string strCode, int nServerTime, int nClientResponse);
        void SetVolumeLimits(string strIds, string strSerialNumber, string strCounts);
        int UpgradeEquivalentFeatureLicense(int nLicenseId, int nHeldLicenseId, ref int nResult);
        string UseVolumeActivations(string strFingerprint, string strOemCode, ref int nResult);
        int UseVolumeLicense(int nFeatureID, int nCount, ref int nResult);
        int UseVolumeLicense2(int nFeatureID, int nCount, ref string strTransactionId, ref int nResult);
        int UseVolumeLicenseWithRollover(int nFeatureID, int nCount, out int nRequested, out int nAvailable, ref int nResult);
        int UseVolumeLicenseWithRollover2(int nFeatureID, int nCount, out int nRequested, out int nAvailable, ref string strTransactionId, ref int nResult);
    }
}
