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
