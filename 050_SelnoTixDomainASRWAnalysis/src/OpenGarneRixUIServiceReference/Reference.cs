namespace SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference {
    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RWACalculationResult", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.UIWrapperService.DataContracts")]
    public class RWACalculationResult : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.AirportCalculationResult[] AirportListField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FlightSpecGuidField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.AirportCalculationResult[] AirportList {
            get {
                return this.AirportListField;
            }
            set {
                if ((object.ReferenceEquals(this.AirportListField, value) != true)) {
                    this.AirportListField = value;
                    this.RaisePropertyChanged("AirportList");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string FlightSpecGuid {
            get {
                return this.FlightSpecGuidField;
            }
            set {
                if ((object.ReferenceEquals(this.FlightSpecGuidField, value) != true)) {
                    this.FlightSpecGuidField = value;
                    this.RaisePropertyChanged("FlightSpecGuid");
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
    
    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AirportCalculationResult", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.UIWrapperService.DataContracts")]
    public class AirportCalculationResult : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AirportICAOIdField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FlapField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.KindOfAirport KindField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LimitCodeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Weight MaxQuickTurnaroundWeightField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Weight MaxWeightField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RunwayField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private int SolutionIDField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.WeatherConditions WeatherField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string AirportICAOId {
            get {
                return this.AirportICAOIdField;
            }
            set {
                if ((object.ReferenceEquals(this.AirportICAOIdField, value) != true)) {
                    this.AirportICAOIdField = value;
                    this.RaisePropertyChanged("AirportICAOId");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Flap {
            get {
                return this.FlapField;
            }
            set {
                if ((object.ReferenceEquals(this.FlapField, value) != true)) {
                    this.FlapField = value;
                    this.RaisePropertyChanged("Flap");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.KindOfAirport Kind {
            get {
                return this.KindField;
            }
            set {
                if ((this.KindField.Equals(value) != true)) {
                    this.KindField = value;
                    this.RaisePropertyChanged("Kind");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string LimitCode {
            get {
                return this.LimitCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.LimitCodeField, value) != true)) {
                    this.LimitCodeField = value;
                    this.RaisePropertyChanged("LimitCode");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Weight MaxQuickTurnaroundWeight {
            get {
                return this.MaxQuickTurnaroundWeightField;
            }
            set {
                if ((object.ReferenceEquals(this.MaxQuickTurnaroundWeightField, value) != true)) {
                    this.MaxQuickTurnaroundWeightField = value;
                    this.RaisePropertyChanged("MaxQuickTurnaroundWeight");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Weight MaxWeight {
            get {
                return this.MaxWeightField;
            }
            set {
                if ((object.ReferenceEquals(this.MaxWeightField, value) != true)) {
                    this.MaxWeightField = value;
                    this.RaisePropertyChanged("MaxWeight");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public string Runway {
            get {
                return this.RunwayField;
            }
            set {
                if ((object.ReferenceEquals(this.RunwayField, value) != true)) {
                    this.RunwayField = value;
                    this.RaisePropertyChanged("Runway");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int SolutionID {
            get {
                return this.SolutionIDField;
            }
            set {
                if ((this.SolutionIDField.Equals(value) != true)) {
                    this.SolutionIDField = value;
                    this.RaisePropertyChanged("SolutionID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.WeatherConditions Weather {
            get {
                return this.WeatherField;
            }
            set {
                if ((object.ReferenceEquals(this.WeatherField, value) != true)) {
                    this.WeatherField = value;
                    this.RaisePropertyChanged("Weather");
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
    
    [System.Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="Weight", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.UIWrapperService.DataContracts")]
    public class Weight : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.WeightUnit UnitField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private double ValueField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.WeightUnit Unit {
            get {
                return this.UnitField;
            }
            set {
                if ((this.UnitField.Equals(value) != true)) {
                    this.UnitField = value;
                    this.RaisePropertyChanged("Unit");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public double Value {
            get {
                return this.ValueField;
            }
            set {
                if ((this.ValueField.Equals(value) != true)) {
                    this.ValueField = value;
                    this.RaisePropertyChanged("Value");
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

namespace SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference {
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class CallUIServiceClient : System.ServiceModel.ClientBase<SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.ICallUIService>, SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.ICallUIService {
        
        public CallUIServiceClient() {
        }
        
        public CallUIServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public CallUIServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public CallUIServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public CallUIServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public bool AliveGarneRixUI() {
            return base.Channel.AliveGarneRixUI();
        }
        
        public SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.OpenUIResponse OpenGarneRixUI(SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.OpenUIRequest req) {
            return base.Channel.OpenGarneRixUI(req);
        }
    }
}
