// Stands in for the licence engine (SALicImpLib's CLicInterfaceImp; the library KSALicenseCommon.dll, whose file version the server reports). It always refuses: it holds no licence, grants no
// feature and no volume, and refuses activation. A refusal is a COMException whose low word is the engine's error code.
using System;
using System.Runtime.InteropServices;

namespace Galtarix.SAL.SALicImpLib
{
    /// <summary>
    /// Answers each engine call with a fixed result. Queries give zero, -1, empty text, false or
    /// empty arrays. GetMachineID gives Environment.MachineName. Flush, release and check-in calls
    /// do nothing. Most other calls throw through Refuse.
    /// </summary>
    public class CLicInterfaceImp : ILicInterfaceImp
    {
        const int NoFeatures = 8001, NoVolume = 8002, BadID = 8009, NoLicense = 8010, BadIndex = 8011,
                  NoRemoteLic = 8016, NoVolumeAct = 8026, LicNotFound = 8034, NoLicensesAllowed = 8042, BadRemoteSite = 8055;

        static Exception Refuse(int nCode)
        {
            // The HRESULT sets the failure bit and FACILITY_ITF (0x80040000) and puts the code in
            // the low word, so NoLicensesAllowed, 8042 or 0x1F6A, gives 0x80041F6A. Every code
            // here fits in the low word.
            return new COMException("The licence engine refused (" + nCode + ").", unchecked((int)0x80040000) | nCode);
        }

        public void Activate(string strFingerprint) { throw Refuse(NoLicensesAllowed); }
        public void BackgroundFlush() { }
        public void CheckFeatureLicense(int nFeatureID, ref int nResult) { throw Refuse(NoLicense); }
        public void CheckForBackgroundException() { }
        public void Dispose() { }
        public int FindEquivalentLicenseInActivation(int nLicenseId) { return -1; }
        public int GetActivationChecksum() { return 0; }
        public int GetAscentSerialNumber() { return 0; }
        public string GetCurrentCentralSiteGuid(ref int nResult) { throw Refuse(BadRemoteSite); }
        public string GetCurrentRemoteSiteGuid(ref int nResult) { throw Refuse(BadRemoteSite); }
        public string GetCurrentVolumeActivation(ref int nResult) { throw Refuse(NoVolumeAct); }
        public string GetDisplayAscentSerialNumber() { return string.Empty; }
        public string GetExpireSoonWarning() { return string.Empty; }
        public int GetLastUnlockCode() { return 0; }
        public string GetLastVolumeActivation() { return string.Empty; }
        public int GetLicenseCount() { return 0; }
        public int GetLicenseEquivalencyID(int nLicenseId) { return -1; }
        public CLicenseInfoImp GetLicenseInfoFromID(int nLicenseId) { throw Refuse(BadID); }
        public CLicenseInfoImp GetLicenseInfoFromIndex(int nIndex) { throw Refuse(BadIndex); }
        public void GetLicenseNames(out int[] ids, out string[] names) { ids = new int[0]; names = new string[0]; }
        public string GetMachineID() { return Environment.MachineName; }
        public string GetProductCode() { return string.Empty; }
        public string GetRealDisplayAscentSerialNumber() { return string.Empty; }
        public string GetRemoteActivationCode(string strFingerprint, string strOemCode, ref int nServerChallenge) { throw Refuse(NoRemoteLic); }
        public int GetRemoteClientCount() { return 0; }
        public void GetRemoteClientFeature(string strFingerprint, string strOemCode, int nIndex, out int nFeature, out int nCurrentCount) { throw Refuse(BadIndex); }
        public int GetRemoteClientFeatureCount(string strFingerprint, string strOemCode) { return 0; }
        public void GetRemoteClientInfo(int nSlot, ref string strFingerprint, ref string strOemCode, ref string strClientInfo) { throw Refuse(BadIndex); }
        public int GetRemoteClientVersion(string strFingerprint, string strOemCode) { throw Refuse(NoRemoteLic); }
        public string GetSystemLicenseName(int nLicenseId) { throw Refuse(LicNotFound); }
        public int GetVersion() { return 0; }
        public bool HasLicense(int nFeatureID) { return false; }
        public bool IsEvaluationMode() { return false; }
        public void ReleaseClusteredFeatureLicenses(int nLicenseId, int nCount, ref int nResult) { }
        public void ReleaseFeatureLicense(int nLicenseId) { }
        public void RemoteCheckInFeatures(string strFingerprint, string strOemCode) { }
        public void RemoteCheckOutFeature(string strFingerprint, string strOemCode, int nActivationCode, int nBackupActivationCode, ref int nBackupPeriod) { throw Refuse(NoRemoteLic); }
        public void RequestFeatureLicense(int nLicenseId, ref int nResult) { throw Refuse(NoFeatures); }
        public int RequestSharedFeatureLicenses(int nLicenseId, int nCount, ref int nResult, out int nRequested, out int nAvailable) { throw Refuse(NoFeatures); }
        public void ResetRemoteBackupExpiration(int nServerTime, int nClientResponse) { throw Refuse(NoRemoteLic); }
        public void SetAllRemoteSitesFeatures(string strFingerprint, string strOemCode, ref string strIds, ref int nResult) { throw Refuse(BadRemoteSite); }
        public void SetLicenseName(int nLicenseId, string strName) { throw Refuse(BadID); }
        public void SetRemoteActivationCode(string strCode, int nClientChallenge, int nClientResponse) { throw Refuse(NoRemoteLic); }
        public void SetRemoteBackupActivationCode(string strCode, int nServerChallenge, int nClientResponse) { throw Refuse(NoRemoteLic); }
        public void SetRemoteClientInfo(string strFingerprint, string strOemCode, string strClientInfo) { throw Refuse(NoRemoteLic); }
        public void SetVolumeActivation(string strCode, int nServerTime, int nClientResponse) { throw Refuse(NoVolumeAct); }
        public void SetVolumeLimits(string strIds, string strSerialNumber, string strCounts) { throw Refuse(NoLicensesAllowed); }
        public int UpgradeEquivalentFeatureLicense(int nLicenseId, int nHeldLicenseId, ref int nResult) { throw Refuse(NoFeatures); }
        public string UseVolumeActivations(string strFingerprint, string strOemCode, ref int nResult) { throw Refuse(NoVolumeAct); }
        public int UseVolumeLicense(int nFeatureID, int nCount, ref int nResult) { throw Refuse(NoVolume); }
        public int UseVolumeLicense2(int nFeatureID, int nCount, ref string strTransactionId, ref int nResult) { throw Refuse(NoVolume); }
        public int UseVolumeLicenseWithRollover(int nFeatureID, int nCount, out int nRequested, out int nAvailable, ref int nResult) { throw Refuse(NoVolume); }
        public int UseVolumeLicenseWithRollover2(int nFeatureID, int nCount, out int nRequested, out int nAvailable, ref string strTransactionId, ref int nResult) { throw Refuse(NoVolume); }
    }
}
