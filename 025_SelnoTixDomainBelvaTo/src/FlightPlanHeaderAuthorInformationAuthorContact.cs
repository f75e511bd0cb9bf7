namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    public class FlightPlanHeaderAuthorInformationAuthorContact {
        
        private string phoneNumberField;
        
        private string faxNumberField;
        
        private string telexAddressField;
        
        private string emailAddressField;
        
        private string dispatchOfficeField;
        
        public string PhoneNumber {
            get {
                return this.phoneNumberField;
            }
            set {
                this.phoneNumberField = value;
            }
        }
        
        public string FaxNumber {
            get {
                return this.faxNumberField;
            }
            set {
                this.faxNumberField = value;
            }
        }
        
        public string TelexAddress {
            get {
                return this.telexAddressField;
            }
            set {
                this.telexAddressField = value;
            }
        }
        
        public string EmailAddress {
            get {
                return this.emailAddressField;
            }
            set {
                this.emailAddressField = value;
            }
        }
        
        public string DispatchOffice {
            get {
                return this.dispatchOfficeField;
            }
            set {
                this.dispatchOfficeField = value;
            }
        }
    }
}
