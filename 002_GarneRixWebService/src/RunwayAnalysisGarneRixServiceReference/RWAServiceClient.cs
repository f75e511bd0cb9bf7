// The client half of the runway-analysis service reference: the service contract IRWAService, its
// client RWAServiceClient, and the data contracts that Reference.cs and the callers name.
namespace GarneRixWebService.RunwayAnalysisGarneRixServiceReference {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="Weight", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class Weight : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double ValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string UnitField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Unit {
            get {
                return this.UnitField;
            }
            set {
                if ((object.ReferenceEquals(this.UnitField, value) != true)) {
                    this.UnitField = value;
                    this.RaisePropertyChanged("Unit");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="Time", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class Time : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double ValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string UnitField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Unit {
            get {
                return this.UnitField;
            }
            set {
                if ((object.ReferenceEquals(this.UnitField, value) != true)) {
                    this.UnitField = value;
                    this.RaisePropertyChanged("Unit");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="Pressure", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class Pressure : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double ValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string UnitField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Unit {
            get {
                return this.UnitField;
            }
            set {
                if ((object.ReferenceEquals(this.UnitField, value) != true)) {
                    this.UnitField = value;
                    this.RaisePropertyChanged("Unit");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="Speed", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class Speed : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double ValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string UnitField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Unit {
            get {
                return this.UnitField;
            }
            set {
                if ((object.ReferenceEquals(this.UnitField, value) != true)) {
                    this.UnitField = value;
                    this.RaisePropertyChanged("Unit");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="Airport", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class Airport : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ICAOField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RunwayField;
        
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
        public string ICAO {
            get {
                return this.ICAOField;
            }
            set {
                if ((object.ReferenceEquals(this.ICAOField, value) != true)) {
                    this.ICAOField = value;
                    this.RaisePropertyChanged("ICAO");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
    [System.Runtime.Serialization.DataContractAttribute(Name="Aircraft", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class Aircraft : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RegistrationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AircraftTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight TakeOffWeightField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight LandingWeightField;
        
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
        public string Registration {
            get {
                return this.RegistrationField;
            }
            set {
                if ((object.ReferenceEquals(this.RegistrationField, value) != true)) {
                    this.RegistrationField = value;
                    this.RaisePropertyChanged("Registration");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AircraftType {
            get {
                return this.AircraftTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.AircraftTypeField, value) != true)) {
                    this.AircraftTypeField = value;
                    this.RaisePropertyChanged("AircraftType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight TakeOffWeight {
            get {
                return this.TakeOffWeightField;
            }
            set {
                if ((object.ReferenceEquals(this.TakeOffWeightField, value) != true)) {
                    this.TakeOffWeightField = value;
                    this.RaisePropertyChanged("TakeOffWeight");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight LandingWeight {
            get {
                return this.LandingWeightField;
            }
            set {
                if ((object.ReferenceEquals(this.LandingWeightField, value) != true)) {
                    this.LandingWeightField = value;
                    this.RaisePropertyChanged("LandingWeight");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="User", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class User : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string UserNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AccountICAOField;
        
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
        public string UserName {
            get {
                return this.UserNameField;
            }
            set {
                if ((object.ReferenceEquals(this.UserNameField, value) != true)) {
                    this.UserNameField = value;
                    this.RaisePropertyChanged("UserName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AccountICAO {
            get {
                return this.AccountICAOField;
            }
            set {
                if ((object.ReferenceEquals(this.AccountICAOField, value) != true)) {
                    this.AccountICAOField = value;
                    this.RaisePropertyChanged("AccountICAO");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="WeatherConditions", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class WeatherConditions : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Pressure QNHField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int WindDirectionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Speed WindSpeedField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int WindComponentField;
        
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
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Pressure QNH {
            get {
                return this.QNHField;
            }
            set {
                if ((object.ReferenceEquals(this.QNHField, value) != true)) {
                    this.QNHField = value;
                    this.RaisePropertyChanged("QNH");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int WindDirection {
            get {
                return this.WindDirectionField;
            }
            set {
                if ((this.WindDirectionField.Equals(value) != true)) {
                    this.WindDirectionField = value;
                    this.RaisePropertyChanged("WindDirection");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Speed WindSpeed {
            get {
                return this.WindSpeedField;
            }
            set {
                if ((object.ReferenceEquals(this.WindSpeedField, value) != true)) {
                    this.WindSpeedField = value;
                    this.RaisePropertyChanged("WindSpeed");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int WindComponent {
            get {
                return this.WindComponentField;
            }
            set {
                if ((this.WindComponentField.Equals(value) != true)) {
                    this.WindComponentField = value;
                    this.RaisePropertyChanged("WindComponent");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="AirportCalculationResult", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class AirportCalculationResult : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AirportICAOIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FlapField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string KindField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LimitCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight MaxWeightField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RunwayField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string SolutionIDField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.WeatherConditions WeatherField;
        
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Kind {
            get {
                return this.KindField;
            }
            set {
                if ((object.ReferenceEquals(this.KindField, value) != true)) {
                    this.KindField = value;
                    this.RaisePropertyChanged("Kind");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight MaxWeight {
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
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
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SolutionID {
            get {
                return this.SolutionIDField;
            }
            set {
                if ((object.ReferenceEquals(this.SolutionIDField, value) != true)) {
                    this.SolutionIDField = value;
                    this.RaisePropertyChanged("SolutionID");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.WeatherConditions Weather {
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RWACalculationResult", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class RWACalculationResult : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid FlightSpecGuidField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AirportCalculationResult[] AirportResultListField;
        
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
        public System.Guid FlightSpecGuid {
            get {
                return this.FlightSpecGuidField;
            }
            set {
                if ((this.FlightSpecGuidField.Equals(value) != true)) {
                    this.FlightSpecGuidField = value;
                    this.RaisePropertyChanged("FlightSpecGuid");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AirportCalculationResult[] AirportResultList {
            get {
                return this.AirportResultListField;
            }
            set {
                if ((object.ReferenceEquals(this.AirportResultListField, value) != true)) {
                    this.AirportResultListField = value;
                    this.RaisePropertyChanged("AirportResultList");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="LandingRWARequest", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class LandingRWARequest : GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWARequest {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="TakeOffRWARequest", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class TakeOffRWARequest : GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWARequest {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ReportRWARequest", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class ReportRWARequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid FlightSpecGuidField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ProviderTypeField;
        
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
        public System.Guid FlightSpecGuid {
            get {
                return this.FlightSpecGuidField;
            }
            set {
                if ((this.FlightSpecGuidField.Equals(value) != true)) {
                    this.FlightSpecGuidField = value;
                    this.RaisePropertyChanged("FlightSpecGuid");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ProviderType {
            get {
                return this.ProviderTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.ProviderTypeField, value) != true)) {
                    this.ProviderTypeField = value;
                    this.RaisePropertyChanged("ProviderType");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="RWAResponse", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class RWAResponse : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid FlightSpecGuidField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ErrorMessageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReportField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWACalculationResult CalculationResultField;
        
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
        public System.Guid FlightSpecGuid {
            get {
                return this.FlightSpecGuidField;
            }
            set {
                if ((this.FlightSpecGuidField.Equals(value) != true)) {
                    this.FlightSpecGuidField = value;
                    this.RaisePropertyChanged("FlightSpecGuid");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Status {
            get {
                return this.StatusField;
            }
            set {
                if ((object.ReferenceEquals(this.StatusField, value) != true)) {
                    this.StatusField = value;
                    this.RaisePropertyChanged("Status");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ErrorMessage {
            get {
                return this.ErrorMessageField;
            }
            set {
                if ((object.ReferenceEquals(this.ErrorMessageField, value) != true)) {
                    this.ErrorMessageField = value;
                    this.RaisePropertyChanged("ErrorMessage");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Report {
            get {
                return this.ReportField;
            }
            set {
                if ((object.ReferenceEquals(this.ReportField, value) != true)) {
                    this.ReportField = value;
                    this.RaisePropertyChanged("Report");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWACalculationResult CalculationResult {
            get {
                return this.CalculationResultField;
            }
            set {
                if ((object.ReferenceEquals(this.CalculationResultField, value) != true)) {
                    this.CalculationResultField = value;
                    this.RaisePropertyChanged("CalculationResult");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="StatusRequest", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class StatusRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid FlightSpecGuidField;
        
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
        public System.Guid FlightSpecGuid {
            get {
                return this.FlightSpecGuidField;
            }
            set {
                if ((this.FlightSpecGuidField.Equals(value) != true)) {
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="StatusResponse", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class StatusResponse : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid FlightSpecGuidField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusField;
        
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
        public System.Guid FlightSpecGuid {
            get {
                return this.FlightSpecGuidField;
            }
            set {
                if ((this.FlightSpecGuidField.Equals(value) != true)) {
                    this.FlightSpecGuidField = value;
                    this.RaisePropertyChanged("FlightSpecGuid");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Status {
            get {
                return this.StatusField;
            }
            set {
                if ((object.ReferenceEquals(this.StatusField, value) != true)) {
                    this.StatusField = value;
                    this.RaisePropertyChanged("Status");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="LogRequest", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class LogRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid GufiField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IcaoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LogTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MessageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid LogLinkField;
        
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
        public System.Guid Gufi {
            get {
                return this.GufiField;
            }
            set {
                if ((this.GufiField.Equals(value) != true)) {
                    this.GufiField = value;
                    this.RaisePropertyChanged("Gufi");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Icao {
            get {
                return this.IcaoField;
            }
            set {
                if ((object.ReferenceEquals(this.IcaoField, value) != true)) {
                    this.IcaoField = value;
                    this.RaisePropertyChanged("Icao");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LogType {
            get {
                return this.LogTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.LogTypeField, value) != true)) {
                    this.LogTypeField = value;
                    this.RaisePropertyChanged("LogType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Message {
            get {
                return this.MessageField;
            }
            set {
                if ((object.ReferenceEquals(this.MessageField, value) != true)) {
                    this.MessageField = value;
                    this.RaisePropertyChanged("Message");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Guid LogLink {
            get {
                return this.LogLinkField;
            }
            set {
                if ((this.LogLinkField.Equals(value) != true)) {
                    this.LogLinkField = value;
                    this.RaisePropertyChanged("LogLink");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="AdvancedInitResponse", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class AdvancedInitResponse : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int FlightPlanAnalysisIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AirlineIcaoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string GarneRixSystemCodeField;
        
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
        public int FlightPlanAnalysisId {
            get {
                return this.FlightPlanAnalysisIdField;
            }
            set {
                if ((this.FlightPlanAnalysisIdField.Equals(value) != true)) {
                    this.FlightPlanAnalysisIdField = value;
                    this.RaisePropertyChanged("FlightPlanAnalysisId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AirlineIcao {
            get {
                return this.AirlineIcaoField;
            }
            set {
                if ((object.ReferenceEquals(this.AirlineIcaoField, value) != true)) {
                    this.AirlineIcaoField = value;
                    this.RaisePropertyChanged("AirlineIcao");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string GarneRixSystemCode {
            get {
                return this.GarneRixSystemCodeField;
            }
            set {
                if ((object.ReferenceEquals(this.GarneRixSystemCodeField, value) != true)) {
                    this.GarneRixSystemCodeField = value;
                    this.RaisePropertyChanged("GarneRixSystemCode");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="AdvancedResultRequest", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class AdvancedResultRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid FlightSpecGuidField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ProviderTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AirportCalculationResult[] AirportResultListField;
        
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
        public System.Guid FlightSpecGuid {
            get {
                return this.FlightSpecGuidField;
            }
            set {
                if ((this.FlightSpecGuidField.Equals(value) != true)) {
                    this.FlightSpecGuidField = value;
                    this.RaisePropertyChanged("FlightSpecGuid");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ProviderType {
            get {
                return this.ProviderTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.ProviderTypeField, value) != true)) {
                    this.ProviderTypeField = value;
                    this.RaisePropertyChanged("ProviderType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AirportCalculationResult[] AirportResultList {
            get {
                return this.AirportResultListField;
            }
            set {
                if ((object.ReferenceEquals(this.AirportResultListField, value) != true)) {
                    this.AirportResultListField = value;
                    this.RaisePropertyChanged("AirportResultList");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="AdvancedResultResponse", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class AdvancedResultResponse : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsValidField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ErrorField;
        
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
        public bool IsValid {
            get {
                return this.IsValidField;
            }
            set {
                if ((this.IsValidField.Equals(value) != true)) {
                    this.IsValidField = value;
                    this.RaisePropertyChanged("IsValid");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Error {
            get {
                return this.ErrorField;
            }
            set {
                if ((object.ReferenceEquals(this.ErrorField, value) != true)) {
                    this.ErrorField = value;
                    this.RaisePropertyChanged("Error");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://selnotix.rwaservices/2014/08", ConfigurationName="RunwayAnalysisGarneRixServiceReference.IRWAService")]
    public interface IRWAService {
        
        [System.ServiceModel.OperationContractAttribute()]
        GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse GetRunwayAnalysis(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWARequest request);
        
        [System.ServiceModel.OperationContractAttribute()]
        GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse GetLandingRunwayAnalysis(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.LandingRWARequest request);
        
        [System.ServiceModel.OperationContractAttribute()]
        GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse GetTakeOffRunwayAnalysis(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.TakeOffRWARequest request);
        
        [System.ServiceModel.OperationContractAttribute()]
        GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse GetRunwayAnalysisReport(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.ReportRWARequest request);
        
        [System.ServiceModel.OperationContractAttribute()]
        GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWACalculationResult GetRunwayAnalysisTLR(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.ReportRWARequest request);
        
        [System.ServiceModel.OperationContractAttribute()]
        GarneRixWebService.RunwayAnalysisGarneRixServiceReference.StatusResponse GetRunwayAnalysisStatus(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.StatusRequest request);
        
        [System.ServiceModel.OperationContractAttribute()]
        GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AdvancedInitResponse GetValuesInitilzeGarneRixUI(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.StatusRequest request);
        
        [System.ServiceModel.OperationContractAttribute()]
        GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AdvancedResultResponse SetCalculationResult(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AdvancedResultRequest request);
        
        [System.ServiceModel.OperationContractAttribute()]
        bool AddLogMessages(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.LogRequest request);
        
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public interface IRWAServiceChannel : GarneRixWebService.RunwayAnalysisGarneRixServiceReference.IRWAService, System.ServiceModel.IClientChannel {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RWAServiceClient : System.ServiceModel.ClientBase<GarneRixWebService.RunwayAnalysisGarneRixServiceReference.IRWAService>, GarneRixWebService.RunwayAnalysisGarneRixServiceReference.IRWAService {
        
        public RWAServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse GetRunwayAnalysis(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWARequest request) {
            return base.Channel.GetRunwayAnalysis(request);
        }
        
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse GetLandingRunwayAnalysis(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.LandingRWARequest request) {
            return base.Channel.GetLandingRunwayAnalysis(request);
        }
        
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse GetTakeOffRunwayAnalysis(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.TakeOffRWARequest request) {
            return base.Channel.GetTakeOffRunwayAnalysis(request);
        }
        
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse GetRunwayAnalysisReport(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.ReportRWARequest request) {
            return base.Channel.GetRunwayAnalysisReport(request);
        }
        
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWACalculationResult GetRunwayAnalysisTLR(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.ReportRWARequest request) {
            return base.Channel.GetRunwayAnalysisTLR(request);
        }
        
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.StatusResponse GetRunwayAnalysisStatus(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.StatusRequest request) {
            return base.Channel.GetRunwayAnalysisStatus(request);
        }
        
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AdvancedInitResponse GetValuesInitilzeGarneRixUI(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.StatusRequest request) {
            return base.Channel.GetValuesInitilzeGarneRixUI(request);
        }
        
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AdvancedResultResponse SetCalculationResult(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.AdvancedResultRequest request) {
            return base.Channel.SetCalculationResult(request);
        }
        
        public bool AddLogMessages(GarneRixWebService.RunwayAnalysisGarneRixServiceReference.LogRequest request) {
            return base.Channel.AddLogMessages(request);
        }
    }
}
