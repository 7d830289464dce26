namespace Galtarix.Licensing
{
    using System;
    using System.CodeDom.Compiler;
    using System.ServiceModel;
    using Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService;

    [GeneratedCode("System.ServiceModel", "4.0.0.0"), ServiceContract(ConfigurationName="TALicenseServerService.ILicenseServerService", Namespace="http://www.galtarix.com/agility/services/sdk")]
    public interface ILicenseServerService
    {
        [OperationContract(Action="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/ClientDispose", ReplyAction="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/ClientDisposeRes" +
            "ponse")]
        void ClientDispose(string sessionId, string host, string debugName, long licenseServerKey);
        [OperationContract(Action="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/GetServerInfo", ReplyAction="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/GetServerInfoRes" +
            "ponse")]
        LicenseServerInfo GetServerInfo(string sessionId, bool checkServerAvailability);
        [OperationContract(Action="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/Ping", ReplyAction="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/PingResponse")]
        void Ping(string sessionId, string host, string debugName, long licenseServerKey);
        [OperationContract(Action="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/ReleaseFeatureLic" +
            "ense", ReplyAction="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/ReleaseFeatureLic" +
            "enseResponse")]
        void ReleaseFeatureLicense(string sessionId, string host, string debugName, int licenseId, long licenseServerKey);
        [OperationContract(Action="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/RequestFeatureLic" +
            "ense", ReplyAction="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/RequestFeatureLic" +
            "enseResponse")]
        LicenseServerDetails RequestFeatureLicense(string sessionId, string host, string debugName, int licenseId, int challenge, long licenseServerKey);
        [OperationContract(Action="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/RequestSharedFea" +
            "tureLicenses", ReplyAction="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/RequestSharedFea" +
            "tureLicensesResponse")]
        SharedLicenseDetails RequestSharedFeatureLicenses(string sessionId, string host, string debugName, int licenseId, long unitsRequested, int challenge, long licenseServerKey);
        [OperationContract(Action="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/SetLicenseName", ReplyAction="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/SetLicenseName" +
            "Response")]
        void SetLicenseName(string sessionId, int licenseId, string name);
        [OperationContract(Action="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/UseVolumeLicense" +
            "WithRollover", ReplyAction="http://www.galtarix.com/agility/services/sdk/ILicenseServerService/UseVolumeLicense" +
            "WithRolloverResponse")]
        VolumeLicenseRolloverDetails UseVolumeLicenseWithRollover(string sessionId, string host, string debugName, int licenseId, long units, int challenge, long licenseServerKey, long transactionId, string cachedVolumeData);
    }
}
