namespace Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="SharedLicenseDetails", Namespace="http://www.galtarix.com/agility/services/sdk")]
    [System.SerializableAttribute()]
    public class SharedLicenseDetails : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TALicenseServerService.LicenseServerDetails LicenseServerDetailField;
        
        private int ReserveIdField;
        
        private long ReserveUnitsRemainingField;
        
        private long SharedLicenseCountField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public TALicenseServerService.LicenseServerDetails LicenseServerDetail {
            get {
                return this.LicenseServerDetailField;
            }
            set {
                if ((object.ReferenceEquals(this.LicenseServerDetailField, value) != true)) {
                    this.LicenseServerDetailField = value;
                    this.RaisePropertyChanged("LicenseServerDetail");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int ReserveId {
            get {
                return this.ReserveIdField;
            }
            set {
                if ((this.ReserveIdField.Equals(value) != true)) {
                    this.ReserveIdField = value;
                    this.RaisePropertyChanged("ReserveId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public long ReserveUnitsRemaining {
            get {
                return this.ReserveUnitsRemainingField;
            }
            set {
                if ((this.ReserveUnitsRemainingField.Equals(value) != true)) {
                    this.ReserveUnitsRemainingField = value;
                    this.RaisePropertyChanged("ReserveUnitsRemaining");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public long SharedLicenseCount {
            get {
                return this.SharedLicenseCountField;
            }
            set {
                if ((this.SharedLicenseCountField.Equals(value) != true)) {
                    this.SharedLicenseCountField = value;
                    this.RaisePropertyChanged("SharedLicenseCount");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="VolumeLicenseRolloverDetails", Namespace="http://www.galtarix.com/agility/services/sdk")]
    [System.SerializableAttribute()]
    public class VolumeLicenseRolloverDetails : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CachedVolumeDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private TALicenseServerService.LicenseServerDetails LicenseServerDetailField;
        
        private int RolloverIdField;
        
        private long RolloverUnitsField;
        
        private long VolumeLicenseCountField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CachedVolumeData {
            get {
                return this.CachedVolumeDataField;
            }
            set {
                if ((object.ReferenceEquals(this.CachedVolumeDataField, value) != true)) {
                    this.CachedVolumeDataField = value;
                    this.RaisePropertyChanged("CachedVolumeData");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public TALicenseServerService.LicenseServerDetails LicenseServerDetail {
            get {
                return this.LicenseServerDetailField;
            }
            set {
                if ((object.ReferenceEquals(this.LicenseServerDetailField, value) != true)) {
                    this.LicenseServerDetailField = value;
                    this.RaisePropertyChanged("LicenseServerDetail");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int RolloverId {
            get {
                return this.RolloverIdField;
            }
            set {
                if ((this.RolloverIdField.Equals(value) != true)) {
                    this.RolloverIdField = value;
                    this.RaisePropertyChanged("RolloverId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public long RolloverUnits {
            get {
                return this.RolloverUnitsField;
            }
            set {
                if ((this.RolloverUnitsField.Equals(value) != true)) {
                    this.RolloverUnitsField = value;
                    this.RaisePropertyChanged("RolloverUnits");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public long VolumeLicenseCount {
            get {
                return this.VolumeLicenseCountField;
            }
            set {
                if ((this.VolumeLicenseCountField.Equals(value) != true)) {
                    this.VolumeLicenseCountField = value;
                    this.RaisePropertyChanged("VolumeLicenseCount");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="LicenseServerInfo", Namespace="http://www.galtarix.com/agility/services/sdk")]
    [System.SerializableAttribute()]
    public class LicenseServerInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private int VersionField;
        
        private System.DateTime ServerDateField;
        
        private bool IsEvaluationModeField;
        
        private int SerialNumberField;
        
        private string DisplaySerialNumberField;
        
        private string RealDisplaySerialNumberField;
        
        private string MachineIdField;
        
        private string ProductCodeField;
        
        private int ActivationChecksumField;
        
        private TALicenseServerService.LicenseClientInfo[] LicensesInformationField;
        
        private System.Collections.Generic.Dictionary<int, string> LicenseNamesField;
        
        private string ExpireSoonWarningField;
        
        private int LastUnlockCodeField;
        
        private string[] HostsField;
        
        private System.Exception BackgroundExceptionField;
        
        private System.Exception ServerDateExceptionField;
        
        private System.Exception VersionExceptionField;
        
        private System.Exception IsEvaluationModeExceptionField;
        
        private System.Exception SerialNumberExceptionField;
        
        private System.Exception DisplaySerialNumberExceptionField;
        
        private System.Exception RealDisplaySerialNumberExceptionField;
        
        private System.Exception MachineIdExceptionField;
        
        private System.Exception ProductCodeExceptionField;
        
        private System.Exception ActivationChecksumExceptionField;
        
        private System.Exception LicensesInformationExceptionField;
        
        private System.Exception LicenseNamesExceptionField;
        
        private System.Exception ExpireSoonWarningExceptionField;
        
        private System.Exception LastUnlockCodeExceptionField;
        
        private System.Exception HostsExceptionField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int Version {
            get {
                return this.VersionField;
            }
            set {
                if ((this.VersionField.Equals(value) != true)) {
                    this.VersionField = value;
                    this.RaisePropertyChanged("Version");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=1)]
        public System.DateTime ServerDate {
            get {
                return this.ServerDateField;
            }
            set {
                if ((this.ServerDateField.Equals(value) != true)) {
                    this.ServerDateField = value;
                    this.RaisePropertyChanged("ServerDate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=2)]
        public bool IsEvaluationMode {
            get {
                return this.IsEvaluationModeField;
            }
            set {
                if ((this.IsEvaluationModeField.Equals(value) != true)) {
                    this.IsEvaluationModeField = value;
                    this.RaisePropertyChanged("IsEvaluationMode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=3)]
        public int SerialNumber {
            get {
                return this.SerialNumberField;
            }
            set {
                if ((this.SerialNumberField.Equals(value) != true)) {
                    this.SerialNumberField = value;
                    this.RaisePropertyChanged("SerialNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=4)]
        public string DisplaySerialNumber {
            get {
                return this.DisplaySerialNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.DisplaySerialNumberField, value) != true)) {
                    this.DisplaySerialNumberField = value;
                    this.RaisePropertyChanged("DisplaySerialNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=5)]
        public string RealDisplaySerialNumber {
            get {
                return this.RealDisplaySerialNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.RealDisplaySerialNumberField, value) != true)) {
                    this.RealDisplaySerialNumberField = value;
                    this.RaisePropertyChanged("RealDisplaySerialNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=6)]
        public string MachineId {
            get {
                return this.MachineIdField;
            }
            set {
                if ((object.ReferenceEquals(this.MachineIdField, value) != true)) {
                    this.MachineIdField = value;
                    this.RaisePropertyChanged("MachineId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=7)]
        public string ProductCode {
            get {
                return this.ProductCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.ProductCodeField, value) != true)) {
                    this.ProductCodeField = value;
                    this.RaisePropertyChanged("ProductCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=8)]
        public int ActivationChecksum {
            get {
                return this.ActivationChecksumField;
            }
            set {
                if ((this.ActivationChecksumField.Equals(value) != true)) {
                    this.ActivationChecksumField = value;
                    this.RaisePropertyChanged("ActivationChecksum");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=9)]
        public TALicenseServerService.LicenseClientInfo[] LicensesInformation {
            get {
                return this.LicensesInformationField;
            }
            set {
                if ((object.ReferenceEquals(this.LicensesInformationField, value) != true)) {
                    this.LicensesInformationField = value;
                    this.RaisePropertyChanged("LicensesInformation");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=10)]
        public System.Collections.Generic.Dictionary<int, string> LicenseNames {
            get {
                return this.LicenseNamesField;
            }
            set {
                if ((object.ReferenceEquals(this.LicenseNamesField, value) != true)) {
                    this.LicenseNamesField = value;
                    this.RaisePropertyChanged("LicenseNames");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=11)]
        public string ExpireSoonWarning {
            get {
                return this.ExpireSoonWarningField;
            }
            set {
                if ((object.ReferenceEquals(this.ExpireSoonWarningField, value) != true)) {
                    this.ExpireSoonWarningField = value;
                    this.RaisePropertyChanged("ExpireSoonWarning");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=12)]
        public int LastUnlockCode {
            get {
                return this.LastUnlockCodeField;
            }
            set {
                if ((this.LastUnlockCodeField.Equals(value) != true)) {
                    this.LastUnlockCodeField = value;
                    this.RaisePropertyChanged("LastUnlockCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=13)]
        public string[] Hosts {
            get {
                return this.HostsField;
            }
            set {
                if ((object.ReferenceEquals(this.HostsField, value) != true)) {
                    this.HostsField = value;
                    this.RaisePropertyChanged("Hosts");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=14)]
        public System.Exception BackgroundException {
            get {
                return this.BackgroundExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.BackgroundExceptionField, value) != true)) {
                    this.BackgroundExceptionField = value;
                    this.RaisePropertyChanged("BackgroundException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=15)]
        public System.Exception ServerDateException {
            get {
                return this.ServerDateExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.ServerDateExceptionField, value) != true)) {
                    this.ServerDateExceptionField = value;
                    this.RaisePropertyChanged("ServerDateException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=16)]
        public System.Exception VersionException {
            get {
                return this.VersionExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.VersionExceptionField, value) != true)) {
                    this.VersionExceptionField = value;
                    this.RaisePropertyChanged("VersionException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=17)]
        public System.Exception IsEvaluationModeException {
            get {
                return this.IsEvaluationModeExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.IsEvaluationModeExceptionField, value) != true)) {
                    this.IsEvaluationModeExceptionField = value;
                    this.RaisePropertyChanged("IsEvaluationModeException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=18)]
        public System.Exception SerialNumberException {
            get {
                return this.SerialNumberExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.SerialNumberExceptionField, value) != true)) {
                    this.SerialNumberExceptionField = value;
                    this.RaisePropertyChanged("SerialNumberException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=19)]
        public System.Exception DisplaySerialNumberException {
            get {
                return this.DisplaySerialNumberExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DisplaySerialNumberExceptionField, value) != true)) {
                    this.DisplaySerialNumberExceptionField = value;
                    this.RaisePropertyChanged("DisplaySerialNumberException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=20)]
        public System.Exception RealDisplaySerialNumberException {
            get {
                return this.RealDisplaySerialNumberExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.RealDisplaySerialNumberExceptionField, value) != true)) {
                    this.RealDisplaySerialNumberExceptionField = value;
                    this.RaisePropertyChanged("RealDisplaySerialNumberException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=21)]
        public System.Exception MachineIdException {
            get {
                return this.MachineIdExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.MachineIdExceptionField, value) != true)) {
                    this.MachineIdExceptionField = value;
                    this.RaisePropertyChanged("MachineIdException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=22)]
        public System.Exception ProductCodeException {
            get {
                return this.ProductCodeExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.ProductCodeExceptionField, value) != true)) {
                    this.ProductCodeExceptionField = value;
                    this.RaisePropertyChanged("ProductCodeException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=23)]
        public System.Exception ActivationChecksumException {
            get {
                return this.ActivationChecksumExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.ActivationChecksumExceptionField, value) != true)) {
                    this.ActivationChecksumExceptionField = value;
                    this.RaisePropertyChanged("ActivationChecksumException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=24)]
        public System.Exception LicensesInformationException {
            get {
                return this.LicensesInformationExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.LicensesInformationExceptionField, value) != true)) {
                    this.LicensesInformationExceptionField = value;
                    this.RaisePropertyChanged("LicensesInformationException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=25)]
        public System.Exception LicenseNamesException {
            get {
                return this.LicenseNamesExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.LicenseNamesExceptionField, value) != true)) {
                    this.LicenseNamesExceptionField = value;
                    this.RaisePropertyChanged("LicenseNamesException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=26)]
        public System.Exception ExpireSoonWarningException {
            get {
                return this.ExpireSoonWarningExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.ExpireSoonWarningExceptionField, value) != true)) {
                    this.ExpireSoonWarningExceptionField = value;
                    this.RaisePropertyChanged("ExpireSoonWarningException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=27)]
        public System.Exception LastUnlockCodeException {
            get {
                return this.LastUnlockCodeExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.LastUnlockCodeExceptionField, value) != true)) {
                    this.LastUnlockCodeExceptionField = value;
                    this.RaisePropertyChanged("LastUnlockCodeException");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=28)]
        public System.Exception HostsException {
            get {
                return this.HostsExceptionField;
            }
            set {
                if ((object.ReferenceEquals(this.HostsExceptionField, value) != true)) {
                    this.HostsExceptionField = value;
                    this.RaisePropertyChanged("HostsException");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
namespace Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService {
    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="LicenseClientInfo", Namespace="http://www.galtarix.com/agility/services/sdk")]
    public class LicenseClientInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.LicenseClientExpirableVolume[] expirableVolumesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long nonExpirableAbsoluteVolumeCurrentField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long nonExpirableAbsoluteVolumeMaxField;
        
        private long AbsoluteVolumeCurrentField;
        
        private long AbsoluteVolumeMaxField;
        
        private Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.LicenseClientExpirableVolume[] ExpirableVolumes1Field;
        
        private System.DateTime ExpiresField;
        
        private long FeatureCountCurrentField;
        
        private long FeatureCountMaxField;
        
        private int IdField;
        
        private string NameField;
        
        private long NonExpirableAbsoluteVolumeCurrent1Field;
        
        private long NonExpirableAbsoluteVolumeMax1Field;
        
        private long PeriodicVolumeCurrentField;
        
        private long PeriodicVolumeMaxField;
        
        private short PeriodicVolumeTimeField;
        
        private System.DateTime PeriodStartField;
        
        private Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.LicenseClientReserveFeature[] ReserveFeaturesField;
        
        private int ReserveIdField;
        
        private bool IsSystemLicenseField;
        
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.LicenseClientExpirableVolume[] expirableVolumes {
            get {
                return this.expirableVolumesField;
            }
            set {
                if ((object.ReferenceEquals(this.expirableVolumesField, value) != true)) {
                    this.expirableVolumesField = value;
                    this.RaisePropertyChanged("expirableVolumes");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long nonExpirableAbsoluteVolumeCurrent {
            get {
                return this.nonExpirableAbsoluteVolumeCurrentField;
            }
            set {
                if ((this.nonExpirableAbsoluteVolumeCurrentField.Equals(value) != true)) {
                    this.nonExpirableAbsoluteVolumeCurrentField = value;
                    this.RaisePropertyChanged("nonExpirableAbsoluteVolumeCurrent");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long nonExpirableAbsoluteVolumeMax {
            get {
                return this.nonExpirableAbsoluteVolumeMaxField;
            }
            set {
                if ((this.nonExpirableAbsoluteVolumeMaxField.Equals(value) != true)) {
                    this.nonExpirableAbsoluteVolumeMaxField = value;
                    this.RaisePropertyChanged("nonExpirableAbsoluteVolumeMax");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=3)]
        public long AbsoluteVolumeCurrent {
            get {
                return this.AbsoluteVolumeCurrentField;
            }
            set {
                if ((this.AbsoluteVolumeCurrentField.Equals(value) != true)) {
                    this.AbsoluteVolumeCurrentField = value;
                    this.RaisePropertyChanged("AbsoluteVolumeCurrent");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=4)]
        public long AbsoluteVolumeMax {
            get {
                return this.AbsoluteVolumeMaxField;
            }
            set {
                if ((this.AbsoluteVolumeMaxField.Equals(value) != true)) {
                    this.AbsoluteVolumeMaxField = value;
                    this.RaisePropertyChanged("AbsoluteVolumeMax");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="ExpirableVolumes", IsRequired=true, Order=5)]
        public Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.LicenseClientExpirableVolume[] ExpirableVolumes1 {
            get {
                return this.ExpirableVolumes1Field;
            }
            set {
                if ((object.ReferenceEquals(this.ExpirableVolumes1Field, value) != true)) {
                    this.ExpirableVolumes1Field = value;
                    this.RaisePropertyChanged("ExpirableVolumes1");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=6)]
        public System.DateTime Expires {
            get {
                return this.ExpiresField;
            }
            set {
                if ((this.ExpiresField.Equals(value) != true)) {
                    this.ExpiresField = value;
                    this.RaisePropertyChanged("Expires");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=7)]
        public long FeatureCountCurrent {
            get {
                return this.FeatureCountCurrentField;
            }
            set {
                if ((this.FeatureCountCurrentField.Equals(value) != true)) {
                    this.FeatureCountCurrentField = value;
                    this.RaisePropertyChanged("FeatureCountCurrent");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=8)]
        public long FeatureCountMax {
            get {
                return this.FeatureCountMaxField;
            }
            set {
                if ((this.FeatureCountMaxField.Equals(value) != true)) {
                    this.FeatureCountMaxField = value;
                    this.RaisePropertyChanged("FeatureCountMax");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=9)]
        public int Id {
            get {
                return this.IdField;
            }
            set {
                if ((this.IdField.Equals(value) != true)) {
                    this.IdField = value;
                    this.RaisePropertyChanged("Id");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=10)]
        public string Name {
            get {
                return this.NameField;
            }
            set {
                if ((object.ReferenceEquals(this.NameField, value) != true)) {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="NonExpirableAbsoluteVolumeCurrent", IsRequired=true, Order=11)]
        public long NonExpirableAbsoluteVolumeCurrent1 {
            get {
                return this.NonExpirableAbsoluteVolumeCurrent1Field;
            }
            set {
                if ((this.NonExpirableAbsoluteVolumeCurrent1Field.Equals(value) != true)) {
                    this.NonExpirableAbsoluteVolumeCurrent1Field = value;
                    this.RaisePropertyChanged("NonExpirableAbsoluteVolumeCurrent1");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Name="NonExpirableAbsoluteVolumeMax", IsRequired=true, Order=12)]
        public long NonExpirableAbsoluteVolumeMax1 {
            get {
                return this.NonExpirableAbsoluteVolumeMax1Field;
            }
            set {
                if ((this.NonExpirableAbsoluteVolumeMax1Field.Equals(value) != true)) {
                    this.NonExpirableAbsoluteVolumeMax1Field = value;
                    this.RaisePropertyChanged("NonExpirableAbsoluteVolumeMax1");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=13)]
        public long PeriodicVolumeCurrent {
            get {
                return this.PeriodicVolumeCurrentField;
            }
            set {
                if ((this.PeriodicVolumeCurrentField.Equals(value) != true)) {
                    this.PeriodicVolumeCurrentField = value;
                    this.RaisePropertyChanged("PeriodicVolumeCurrent");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=14)]
        public long PeriodicVolumeMax {
            get {
                return this.PeriodicVolumeMaxField;
            }
            set {
                if ((this.PeriodicVolumeMaxField.Equals(value) != true)) {
                    this.PeriodicVolumeMaxField = value;
                    this.RaisePropertyChanged("PeriodicVolumeMax");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=15)]
        public short PeriodicVolumeTime {
            get {
                return this.PeriodicVolumeTimeField;
            }
            set {
                if ((this.PeriodicVolumeTimeField.Equals(value) != true)) {
                    this.PeriodicVolumeTimeField = value;
                    this.RaisePropertyChanged("PeriodicVolumeTime");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=16)]
        public System.DateTime PeriodStart {
            get {
                return this.PeriodStartField;
            }
            set {
                if ((this.PeriodStartField.Equals(value) != true)) {
                    this.PeriodStartField = value;
                    this.RaisePropertyChanged("PeriodStart");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=17)]
        public Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.LicenseClientReserveFeature[] ReserveFeatures {
            get {
                return this.ReserveFeaturesField;
            }
            set {
                if ((object.ReferenceEquals(this.ReserveFeaturesField, value) != true)) {
                    this.ReserveFeaturesField = value;
                    this.RaisePropertyChanged("ReserveFeatures");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=18)]
        public int ReserveId {
            get {
                return this.ReserveIdField;
            }
            set {
                if ((this.ReserveIdField.Equals(value) != true)) {
                    this.ReserveIdField = value;
                    this.RaisePropertyChanged("ReserveId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=19)]
        public bool IsSystemLicense {
            get {
                return this.IsSystemLicenseField;
            }
            set {
                if ((this.IsSystemLicenseField.Equals(value) != true)) {
                    this.IsSystemLicenseField = value;
                    this.RaisePropertyChanged("IsSystemLicense");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged3, propertyChanged2);
                }
                    while ((object.ReferenceEquals(propertyChanged, propertyChanged2) == false));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged3, propertyChanged2);
                }
                    while ((object.ReferenceEquals(propertyChanged, propertyChanged2) == false));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="LicenseClientExpirableVolume", Namespace="http://www.galtarix.com/agility/services/sdk")]
    public class LicenseClientExpirableVolume : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private System.DateTime ExpiresField;
        
        private long VolumeCurrentField;
        
        private long VolumeMaxField;
        
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public System.DateTime Expires {
            get {
                return this.ExpiresField;
            }
            set {
                if ((this.ExpiresField.Equals(value) != true)) {
                    this.ExpiresField = value;
                    this.RaisePropertyChanged("Expires");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public long VolumeCurrent {
            get {
                return this.VolumeCurrentField;
            }
            set {
                if ((this.VolumeCurrentField.Equals(value) != true)) {
                    this.VolumeCurrentField = value;
                    this.RaisePropertyChanged("VolumeCurrent");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public long VolumeMax {
            get {
                return this.VolumeMaxField;
            }
            set {
                if ((this.VolumeMaxField.Equals(value) != true)) {
                    this.VolumeMaxField = value;
                    this.RaisePropertyChanged("VolumeMax");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged3, propertyChanged2);
                }
                    while ((object.ReferenceEquals(propertyChanged, propertyChanged2) == false));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged3, propertyChanged2);
                }
                    while ((object.ReferenceEquals(propertyChanged, propertyChanged2) == false));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="LicenseClientReserveFeature", Namespace="http://www.galtarix.com/agility/services/sdk")]
    public class LicenseClientReserveFeature : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private System.DateTime ExpiresField;
        
        private long FeatureCountCurrentField;
        
        private System.ComponentModel.PropertyChangedEventHandler PropertyChangedField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public System.DateTime Expires {
            get {
                return this.ExpiresField;
            }
            set {
                if ((this.ExpiresField.Equals(value) != true)) {
                    this.ExpiresField = value;
                    this.RaisePropertyChanged("Expires");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public long FeatureCountCurrent {
            get {
                return this.FeatureCountCurrentField;
            }
            set {
                if ((this.FeatureCountCurrentField.Equals(value) != true)) {
                    this.FeatureCountCurrentField = value;
                    this.RaisePropertyChanged("FeatureCountCurrent");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged3, propertyChanged2);
                }
                    while ((object.ReferenceEquals(propertyChanged, propertyChanged2) == false));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.PropertyChangedField, propertyChanged3, propertyChanged2);
                }
                    while ((object.ReferenceEquals(propertyChanged, propertyChanged2) == false));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChangedField;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
