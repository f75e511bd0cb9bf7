namespace GarneRixWebService.RunwayAnalysisGarneRixServiceReference {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RWARequest", Namespace="http://selnotix.rwaservices.datacontract/2014/08")]
    [System.SerializableAttribute()]
    public class RWARequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAFlightLog FlightLogField;
        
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
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAFlightLog FlightLog {
            get {
                return this.FlightLogField;
            }
            set {
                if ((object.ReferenceEquals(this.FlightLogField, value) != true)) {
                    this.FlightLogField = value;
                    this.RaisePropertyChanged("FlightLog");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="RWAFlightLog", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class RWAFlightLog : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAFlightSpecification FlightSpecificationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.FuelPackage FuelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.FlightTimes TimesField;
        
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
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAFlightSpecification FlightSpecification {
            get {
                return this.FlightSpecificationField;
            }
            set {
                if ((object.ReferenceEquals(this.FlightSpecificationField, value) != true)) {
                    this.FlightSpecificationField = value;
                    this.RaisePropertyChanged("FlightSpecification");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.FuelPackage Fuel {
            get {
                return this.FuelField;
            }
            set {
                if ((object.ReferenceEquals(this.FuelField, value) != true)) {
                    this.FuelField = value;
                    this.RaisePropertyChanged("Fuel");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.FlightTimes Times {
            get {
                return this.TimesField;
            }
            set {
                if ((object.ReferenceEquals(this.TimesField, value) != true)) {
                    this.TimesField = value;
                    this.RaisePropertyChanged("Times");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="RWAFlightSpecification", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class RWAFlightSpecification : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport ALT1Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport ALT2Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Aircraft AcftField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport DALTField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport DepartureAirportField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport DestinationAirportField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FlightNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Guid FlightSpecGuidField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int FlightlevelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.User UserField;
        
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
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport ALT1 {
            get {
                return this.ALT1Field;
            }
            set {
                if ((object.ReferenceEquals(this.ALT1Field, value) != true)) {
                    this.ALT1Field = value;
                    this.RaisePropertyChanged("ALT1");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport ALT2 {
            get {
                return this.ALT2Field;
            }
            set {
                if ((object.ReferenceEquals(this.ALT2Field, value) != true)) {
                    this.ALT2Field = value;
                    this.RaisePropertyChanged("ALT2");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Aircraft Acft {
            get {
                return this.AcftField;
            }
            set {
                if ((object.ReferenceEquals(this.AcftField, value) != true)) {
                    this.AcftField = value;
                    this.RaisePropertyChanged("Acft");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport DALT {
            get {
                return this.DALTField;
            }
            set {
                if ((object.ReferenceEquals(this.DALTField, value) != true)) {
                    this.DALTField = value;
                    this.RaisePropertyChanged("DALT");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport DepartureAirport {
            get {
                return this.DepartureAirportField;
            }
            set {
                if ((object.ReferenceEquals(this.DepartureAirportField, value) != true)) {
                    this.DepartureAirportField = value;
                    this.RaisePropertyChanged("DepartureAirport");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport DestinationAirport {
            get {
                return this.DestinationAirportField;
            }
            set {
                if ((object.ReferenceEquals(this.DestinationAirportField, value) != true)) {
                    this.DestinationAirportField = value;
                    this.RaisePropertyChanged("DestinationAirport");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FlightNumber {
            get {
                return this.FlightNumberField;
            }
            set {
                if ((object.ReferenceEquals(this.FlightNumberField, value) != true)) {
                    this.FlightNumberField = value;
                    this.RaisePropertyChanged("FlightNumber");
                }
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
        public int Flightlevel {
            get {
                return this.FlightlevelField;
            }
            set {
                if ((this.FlightlevelField.Equals(value) != true)) {
                    this.FlightlevelField = value;
                    this.RaisePropertyChanged("Flightlevel");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.User User {
            get {
                return this.UserField;
            }
            set {
                if ((object.ReferenceEquals(this.UserField, value) != true)) {
                    this.UserField = value;
                    this.RaisePropertyChanged("User");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="FuelPackage", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class FuelPackage : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight EnrouteFuelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double FuelBiasField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight MaxTotalFuelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight MinTotalFuelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight TaxiFuelField;
        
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
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight EnrouteFuel {
            get {
                return this.EnrouteFuelField;
            }
            set {
                if ((object.ReferenceEquals(this.EnrouteFuelField, value) != true)) {
                    this.EnrouteFuelField = value;
                    this.RaisePropertyChanged("EnrouteFuel");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double FuelBias {
            get {
                return this.FuelBiasField;
            }
            set {
                if ((this.FuelBiasField.Equals(value) != true)) {
                    this.FuelBiasField = value;
                    this.RaisePropertyChanged("FuelBias");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight MaxTotalFuel {
            get {
                return this.MaxTotalFuelField;
            }
            set {
                if ((object.ReferenceEquals(this.MaxTotalFuelField, value) != true)) {
                    this.MaxTotalFuelField = value;
                    this.RaisePropertyChanged("MaxTotalFuel");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight MinTotalFuel {
            get {
                return this.MinTotalFuelField;
            }
            set {
                if ((object.ReferenceEquals(this.MinTotalFuelField, value) != true)) {
                    this.MinTotalFuelField = value;
                    this.RaisePropertyChanged("MinTotalFuel");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Weight TaxiFuel {
            get {
                return this.TaxiFuelField;
            }
            set {
                if ((object.ReferenceEquals(this.TaxiFuelField, value) != true)) {
                    this.TaxiFuelField = value;
                    this.RaisePropertyChanged("TaxiFuel");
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
    [System.Runtime.Serialization.DataContractAttribute(Name="FlightTimes", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts")]
    [System.SerializableAttribute()]
    public class FlightTimes : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Time Alternate1TimeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Time Alternate2TimeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime EstimatedTimeOfArrivalField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ScheduledTimeOfDepartureField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Time TimeToDestinationField;
        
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
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Time Alternate1Time {
            get {
                return this.Alternate1TimeField;
            }
            set {
                if ((object.ReferenceEquals(this.Alternate1TimeField, value) != true)) {
                    this.Alternate1TimeField = value;
                    this.RaisePropertyChanged("Alternate1Time");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Time Alternate2Time {
            get {
                return this.Alternate2TimeField;
            }
            set {
                if ((object.ReferenceEquals(this.Alternate2TimeField, value) != true)) {
                    this.Alternate2TimeField = value;
                    this.RaisePropertyChanged("Alternate2Time");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime EstimatedTimeOfArrival {
            get {
                return this.EstimatedTimeOfArrivalField;
            }
            set {
                if ((this.EstimatedTimeOfArrivalField.Equals(value) != true)) {
                    this.EstimatedTimeOfArrivalField = value;
                    this.RaisePropertyChanged("EstimatedTimeOfArrival");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ScheduledTimeOfDeparture {
            get {
                return this.ScheduledTimeOfDepartureField;
            }
            set {
                if ((this.ScheduledTimeOfDepartureField.Equals(value) != true)) {
                    this.ScheduledTimeOfDepartureField = value;
                    this.RaisePropertyChanged("ScheduledTimeOfDeparture");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Time TimeToDestination {
            get {
                return this.TimeToDestinationField;
            }
            set {
                if ((object.ReferenceEquals(this.TimeToDestinationField, value) != true)) {
                    this.TimeToDestinationField = value;
                    this.RaisePropertyChanged("TimeToDestination");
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
