namespace SelnoTix.Domain.ASRWAnalysis.APGServiceProxy {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="PerfSVCSoap", Namespace="http://atlas.apg.aero/MobilePerform/")]
    public class PerfSVC : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback ThrowTestExceptionOperationCompleted;
        
        private System.Threading.SendOrPostCallback Wait60OperationCompleted;
        
        private System.Threading.SendOrPostCallback CheckMobilePerform2OperationCompleted;
        
        private System.Threading.SendOrPostCallback GetCustTailsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetCustTailsIntOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetTailOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetRunwayDPTextOperationCompleted;
        
        private System.Threading.SendOrPostCallback StartNewJobOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllPerfAircraftEnginePairOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllPerfAircraftTypeOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllPerfEngineTypesByAircraftTypeOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAirfieldWxOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAirfieldNewOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAirfieldOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAirfieldWithDPNewOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAirfieldWithDPOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetNOTAMSOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetJobOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddTempShortenedRunwayToAirfieldOperationCompleted;
        
        private System.Threading.SendOrPostCallback CreateTempShortenedRunwayOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisAllRunwaysTOLDOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisAllRunwaysTOLD3OperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisAllRunwaysTOLD2OperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisAllRunwaysTOLDTakeoffOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisAllRunwaysTOLDLandingOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisAllRunwaysEROperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisAllRunwaysTOLDAlternateOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetPerfAircraftOperationCompleted;
        
        private System.Threading.SendOrPostCallback CheckAirfieldOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunVSpeedsParamsOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunVSpeedsParams3OperationCompleted;
        
        private System.Threading.SendOrPostCallback RunVSpeedsOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunVSpeeds3OperationCompleted;
        
        private System.Threading.SendOrPostCallback RunVSpeeds2OperationCompleted;
        
        private System.Threading.SendOrPostCallback RunEmergencyReturnOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunRDTOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunCalcLDDistanceOperationCompleted;
        
        private System.Threading.SendOrPostCallback LoginOperationCompleted;
        
        private System.Threading.SendOrPostCallback IsWebServiceAvailableOperationCompleted;
        
        private System.Threading.SendOrPostCallback LoginIntOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetTailsWithPerformanceOptionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback ConvertWeightOperationCompleted;
        
        private System.Threading.SendOrPostCallback ConvertTailOperationCompleted;
        
        private System.Threading.SendOrPostCallback ConvertAnalysisOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetTailsForOfflineOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetIntegratorOfflineAircraftOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisMultTempsOperationCompleted;
        
        private System.Threading.SendOrPostCallback RunAnalysisAllRunwaysTOLDEROperationCompleted;
        
        private System.Threading.SendOrPostCallback RunMultiAirfieldAnalysisOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;
        
        public PerfSVC() {
            this.Url = global::SelnoTix.Domain.ASRWAnalysis.Properties.Settings.Default.ASRWAnalysis_APGServiceProxy_PerfSVC;
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public new string Url {
            get {
                return base.Url;
            }
            set {
                if ((((this.IsLocalFileSystemWebService(base.Url) == true) 
                            && (this.useDefaultCredentialsSetExplicitly == false)) 
                            && (this.IsLocalFileSystemWebService(value) == false))) {
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public event ThrowTestExceptionCompletedEventHandler ThrowTestExceptionCompleted;
        
        public event Wait60CompletedEventHandler Wait60Completed;
        
        public event CheckMobilePerform2CompletedEventHandler CheckMobilePerform2Completed;
        
        public event GetCustTailsCompletedEventHandler GetCustTailsCompleted;
        
        public event GetCustTailsIntCompletedEventHandler GetCustTailsIntCompleted;
        
        public event GetTailCompletedEventHandler GetTailCompleted;
        
        public event GetRunwayDPTextCompletedEventHandler GetRunwayDPTextCompleted;
        
        public event StartNewJobCompletedEventHandler StartNewJobCompleted;
        
        public event GetAllPerfAircraftEnginePairCompletedEventHandler GetAllPerfAircraftEnginePairCompleted;
        
        public event GetAllPerfAircraftTypeCompletedEventHandler GetAllPerfAircraftTypeCompleted;
        
        public event GetAllPerfEngineTypesByAircraftTypeCompletedEventHandler GetAllPerfEngineTypesByAircraftTypeCompleted;
        
        public event GetAirfieldWxCompletedEventHandler GetAirfieldWxCompleted;
        
        public event GetAirfieldNewCompletedEventHandler GetAirfieldNewCompleted;
        
        public event GetAirfieldCompletedEventHandler GetAirfieldCompleted;
        
        public event GetAirfieldWithDPNewCompletedEventHandler GetAirfieldWithDPNewCompleted;
        
        public event GetAirfieldWithDPCompletedEventHandler GetAirfieldWithDPCompleted;
        
        public event GetNOTAMSCompletedEventHandler GetNOTAMSCompleted;
        
        public event GetJobCompletedEventHandler GetJobCompleted;
        
        public event AddTempShortenedRunwayToAirfieldCompletedEventHandler AddTempShortenedRunwayToAirfieldCompleted;
        
        public event CreateTempShortenedRunwayCompletedEventHandler CreateTempShortenedRunwayCompleted;
        
        public event RunAnalysisCompletedEventHandler RunAnalysisCompleted;
        
        public event RunAnalysisAllRunwaysTOLDCompletedEventHandler RunAnalysisAllRunwaysTOLDCompleted;
        
        public event RunAnalysisAllRunwaysTOLD3CompletedEventHandler RunAnalysisAllRunwaysTOLD3Completed;
        
        public event RunAnalysisAllRunwaysTOLD2CompletedEventHandler RunAnalysisAllRunwaysTOLD2Completed;
        
        public event RunAnalysisAllRunwaysTOLDTakeoffCompletedEventHandler RunAnalysisAllRunwaysTOLDTakeoffCompleted;
        
        public event RunAnalysisAllRunwaysTOLDLandingCompletedEventHandler RunAnalysisAllRunwaysTOLDLandingCompleted;
        
        public event RunAnalysisAllRunwaysERCompletedEventHandler RunAnalysisAllRunwaysERCompleted;
        
        public event RunAnalysisAllRunwaysTOLDAlternateCompletedEventHandler RunAnalysisAllRunwaysTOLDAlternateCompleted;
        
        public event GetPerfAircraftCompletedEventHandler GetPerfAircraftCompleted;
        
        public event CheckAirfieldCompletedEventHandler CheckAirfieldCompleted;
        
        public event RunVSpeedsParamsCompletedEventHandler RunVSpeedsParamsCompleted;
        
        public event RunVSpeedsParams3CompletedEventHandler RunVSpeedsParams3Completed;
        
        public event RunVSpeedsCompletedEventHandler RunVSpeedsCompleted;
        
        public event RunVSpeeds3CompletedEventHandler RunVSpeeds3Completed;
        
        public event RunVSpeeds2CompletedEventHandler RunVSpeeds2Completed;
        
        public event RunEmergencyReturnCompletedEventHandler RunEmergencyReturnCompleted;
        
        public event RunRDTCompletedEventHandler RunRDTCompleted;
        
        public event RunCalcLDDistanceCompletedEventHandler RunCalcLDDistanceCompleted;
        
        public event LoginCompletedEventHandler LoginCompleted;
        
        public event IsWebServiceAvailableCompletedEventHandler IsWebServiceAvailableCompleted;
        
        public event LoginIntCompletedEventHandler LoginIntCompleted;
        
        public event GetTailsWithPerformanceOptionsCompletedEventHandler GetTailsWithPerformanceOptionsCompleted;
        
        public event ConvertWeightCompletedEventHandler ConvertWeightCompleted;
        
        public event ConvertTailCompletedEventHandler ConvertTailCompleted;
        
        public event ConvertAnalysisCompletedEventHandler ConvertAnalysisCompleted;
        
        public event GetTailsForOfflineCompletedEventHandler GetTailsForOfflineCompleted;
        
        public event GetIntegratorOfflineAircraftCompletedEventHandler GetIntegratorOfflineAircraftCompleted;
        
        public event RunAnalysisMultTempsCompletedEventHandler RunAnalysisMultTempsCompleted;
        
        public event RunAnalysisAllRunwaysTOLDERCompletedEventHandler RunAnalysisAllRunwaysTOLDERCompleted;
        
        public event RunMultiAirfieldAnalysisCompletedEventHandler RunMultiAirfieldAnalysisCompleted;
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/ThrowTestException", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void ThrowTestException(string TestMessage) {
            this.Invoke("ThrowTestException", new object[] {
                        TestMessage});
        }
        
        public void ThrowTestExceptionAsync(string TestMessage) {
            this.ThrowTestExceptionAsync(TestMessage, null);
        }
        
        public void ThrowTestExceptionAsync(string TestMessage, object userState) {
            if ((this.ThrowTestExceptionOperationCompleted == null)) {
                this.ThrowTestExceptionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnThrowTestExceptionOperationCompleted);
            }
            this.InvokeAsync("ThrowTestException", new object[] {
                        TestMessage}, this.ThrowTestExceptionOperationCompleted, userState);
        }
        
        private void OnThrowTestExceptionOperationCompleted(object arg) {
            if ((this.ThrowTestExceptionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ThrowTestExceptionCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/Wait60", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string Wait60() {
            object[] results = this.Invoke("Wait60", new object[0]);
            return ((string)(results[0]));
        }
        
        public void Wait60Async() {
            this.Wait60Async(null);
        }
        
        public void Wait60Async(object userState) {
            if ((this.Wait60OperationCompleted == null)) {
                this.Wait60OperationCompleted = new System.Threading.SendOrPostCallback(this.OnWait60OperationCompleted);
            }
            this.InvokeAsync("Wait60", new object[0], this.Wait60OperationCompleted, userState);
        }
        
        private void OnWait60OperationCompleted(object arg) {
            if ((this.Wait60Completed != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.Wait60Completed(this, new Wait60CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/CheckMobilePerform2", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string CheckMobilePerform2() {
            object[] results = this.Invoke("CheckMobilePerform2", new object[0]);
            return ((string)(results[0]));
        }
        
        public void CheckMobilePerform2Async() {
            this.CheckMobilePerform2Async(null);
        }
        
        public void CheckMobilePerform2Async(object userState) {
            if ((this.CheckMobilePerform2OperationCompleted == null)) {
                this.CheckMobilePerform2OperationCompleted = new System.Threading.SendOrPostCallback(this.OnCheckMobilePerform2OperationCompleted);
            }
            this.InvokeAsync("CheckMobilePerform2", new object[0], this.CheckMobilePerform2OperationCompleted, userState);
        }
        
        private void OnCheckMobilePerform2OperationCompleted(object arg) {
            if ((this.CheckMobilePerform2Completed != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CheckMobilePerform2Completed(this, new CheckMobilePerform2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetCustTails", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public CustTail[] GetCustTails(CustomerProfile CustomerProfile) {
            object[] results = this.Invoke("GetCustTails", new object[] {
                        CustomerProfile});
            return ((CustTail[])(results[0]));
        }
        
        public void GetCustTailsAsync(CustomerProfile CustomerProfile) {
            this.GetCustTailsAsync(CustomerProfile, null);
        }
        
        public void GetCustTailsAsync(CustomerProfile CustomerProfile, object userState) {
            if ((this.GetCustTailsOperationCompleted == null)) {
                this.GetCustTailsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetCustTailsOperationCompleted);
            }
            this.InvokeAsync("GetCustTails", new object[] {
                        CustomerProfile}, this.GetCustTailsOperationCompleted, userState);
        }
        
        private void OnGetCustTailsOperationCompleted(object arg) {
            if ((this.GetCustTailsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetCustTailsCompleted(this, new GetCustTailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetCustTailsInt", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public CustTail[] GetCustTailsInt(CustomerProfile CustomerProfile) {
            object[] results = this.Invoke("GetCustTailsInt", new object[] {
                        CustomerProfile});
            return ((CustTail[])(results[0]));
        }
        
        public void GetCustTailsIntAsync(CustomerProfile CustomerProfile) {
            this.GetCustTailsIntAsync(CustomerProfile, null);
        }
        
        public void GetCustTailsIntAsync(CustomerProfile CustomerProfile, object userState) {
            if ((this.GetCustTailsIntOperationCompleted == null)) {
                this.GetCustTailsIntOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetCustTailsIntOperationCompleted);
            }
            this.InvokeAsync("GetCustTailsInt", new object[] {
                        CustomerProfile}, this.GetCustTailsIntOperationCompleted, userState);
        }
        
        private void OnGetCustTailsIntOperationCompleted(object arg) {
            if ((this.GetCustTailsIntCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetCustTailsIntCompleted(this, new GetCustTailsIntCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetTail", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PerfTail GetTail(CustomerProfile CustomerProfile, string TailNumber) {
            object[] results = this.Invoke("GetTail", new object[] {
                        CustomerProfile,
                        TailNumber});
            return ((PerfTail)(results[0]));
        }
        
        public void GetTailAsync(CustomerProfile CustomerProfile, string TailNumber) {
            this.GetTailAsync(CustomerProfile, TailNumber, null);
        }
        
        public void GetTailAsync(CustomerProfile CustomerProfile, string TailNumber, object userState) {
            if ((this.GetTailOperationCompleted == null)) {
                this.GetTailOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetTailOperationCompleted);
            }
            this.InvokeAsync("GetTail", new object[] {
                        CustomerProfile,
                        TailNumber}, this.GetTailOperationCompleted, userState);
        }
        
        private void OnGetTailOperationCompleted(object arg) {
            if ((this.GetTailCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetTailCompleted(this, new GetTailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetRunwayDPText", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetRunwayDPText(CustomerProfile CustomerProfile, string ICAO, string RunwayName) {
            object[] results = this.Invoke("GetRunwayDPText", new object[] {
                        CustomerProfile,
                        ICAO,
                        RunwayName});
            return ((string)(results[0]));
        }
        
        public void GetRunwayDPTextAsync(CustomerProfile CustomerProfile, string ICAO, string RunwayName) {
            this.GetRunwayDPTextAsync(CustomerProfile, ICAO, RunwayName, null);
        }
        
        public void GetRunwayDPTextAsync(CustomerProfile CustomerProfile, string ICAO, string RunwayName, object userState) {
            if ((this.GetRunwayDPTextOperationCompleted == null)) {
                this.GetRunwayDPTextOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetRunwayDPTextOperationCompleted);
            }
            this.InvokeAsync("GetRunwayDPText", new object[] {
                        CustomerProfile,
                        ICAO,
                        RunwayName}, this.GetRunwayDPTextOperationCompleted, userState);
        }
        
        private void OnGetRunwayDPTextOperationCompleted(object arg) {
            if ((this.GetRunwayDPTextCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetRunwayDPTextCompleted(this, new GetRunwayDPTextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/StartNewJob", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string StartNewJob(CustomerProfile CustomerProfile) {
            object[] results = this.Invoke("StartNewJob", new object[] {
                        CustomerProfile});
            return ((string)(results[0]));
        }
        
        public void StartNewJobAsync(CustomerProfile CustomerProfile) {
            this.StartNewJobAsync(CustomerProfile, null);
        }
        
        public void StartNewJobAsync(CustomerProfile CustomerProfile, object userState) {
            if ((this.StartNewJobOperationCompleted == null)) {
                this.StartNewJobOperationCompleted = new System.Threading.SendOrPostCallback(this.OnStartNewJobOperationCompleted);
            }
            this.InvokeAsync("StartNewJob", new object[] {
                        CustomerProfile}, this.StartNewJobOperationCompleted, userState);
        }
        
        private void OnStartNewJobOperationCompleted(object arg) {
            if ((this.StartNewJobCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.StartNewJobCompleted(this, new StartNewJobCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetAllPerfAircraftEnginePair", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public AircraftEnginePair[] GetAllPerfAircraftEnginePair(string IntegratorUser_Name, string Password) {
            object[] results = this.Invoke("GetAllPerfAircraftEnginePair", new object[] {
                        IntegratorUser_Name,
                        Password});
            return ((AircraftEnginePair[])(results[0]));
        }
        
        public void GetAllPerfAircraftEnginePairAsync(string IntegratorUser_Name, string Password) {
            this.GetAllPerfAircraftEnginePairAsync(IntegratorUser_Name, Password, null);
        }
        
        public void GetAllPerfAircraftEnginePairAsync(string IntegratorUser_Name, string Password, object userState) {
            if ((this.GetAllPerfAircraftEnginePairOperationCompleted == null)) {
                this.GetAllPerfAircraftEnginePairOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllPerfAircraftEnginePairOperationCompleted);
            }
            this.InvokeAsync("GetAllPerfAircraftEnginePair", new object[] {
                        IntegratorUser_Name,
                        Password}, this.GetAllPerfAircraftEnginePairOperationCompleted, userState);
        }
        
        private void OnGetAllPerfAircraftEnginePairOperationCompleted(object arg) {
            if ((this.GetAllPerfAircraftEnginePairCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllPerfAircraftEnginePairCompleted(this, new GetAllPerfAircraftEnginePairCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetAllPerfAircraftType", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string[] GetAllPerfAircraftType(string IntegratorUser_Name, string Password) {
            object[] results = this.Invoke("GetAllPerfAircraftType", new object[] {
                        IntegratorUser_Name,
                        Password});
            return ((string[])(results[0]));
        }
        
        public void GetAllPerfAircraftTypeAsync(string IntegratorUser_Name, string Password) {
            this.GetAllPerfAircraftTypeAsync(IntegratorUser_Name, Password, null);
        }
        
        public void GetAllPerfAircraftTypeAsync(string IntegratorUser_Name, string Password, object userState) {
            if ((this.GetAllPerfAircraftTypeOperationCompleted == null)) {
                this.GetAllPerfAircraftTypeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllPerfAircraftTypeOperationCompleted);
            }
            this.InvokeAsync("GetAllPerfAircraftType", new object[] {
                        IntegratorUser_Name,
                        Password}, this.GetAllPerfAircraftTypeOperationCompleted, userState);
        }
        
        private void OnGetAllPerfAircraftTypeOperationCompleted(object arg) {
            if ((this.GetAllPerfAircraftTypeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllPerfAircraftTypeCompleted(this, new GetAllPerfAircraftTypeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetAllPerfEngineTypesByAircraftType", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string[] GetAllPerfEngineTypesByAircraftType(string IntegratorUser_Name, string Password, string Aircraft) {
            object[] results = this.Invoke("GetAllPerfEngineTypesByAircraftType", new object[] {
                        IntegratorUser_Name,
                        Password,
                        Aircraft});
            return ((string[])(results[0]));
        }
        
        public void GetAllPerfEngineTypesByAircraftTypeAsync(string IntegratorUser_Name, string Password, string Aircraft) {
            this.GetAllPerfEngineTypesByAircraftTypeAsync(IntegratorUser_Name, Password, Aircraft, null);
        }
        
        public void GetAllPerfEngineTypesByAircraftTypeAsync(string IntegratorUser_Name, string Password, string Aircraft, object userState) {
            if ((this.GetAllPerfEngineTypesByAircraftTypeOperationCompleted == null)) {
                this.GetAllPerfEngineTypesByAircraftTypeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllPerfEngineTypesByAircraftTypeOperationCompleted);
            }
            this.InvokeAsync("GetAllPerfEngineTypesByAircraftType", new object[] {
                        IntegratorUser_Name,
                        Password,
                        Aircraft}, this.GetAllPerfEngineTypesByAircraftTypeOperationCompleted, userState);
        }
        
        private void OnGetAllPerfEngineTypesByAircraftTypeOperationCompleted(object arg) {
            if ((this.GetAllPerfEngineTypesByAircraftTypeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllPerfEngineTypesByAircraftTypeCompleted(this, new GetAllPerfEngineTypesByAircraftTypeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetAirfieldWx", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Conditions GetAirfieldWx(CustomerProfile CustomerProfile, string ICAO) {
            object[] results = this.Invoke("GetAirfieldWx", new object[] {
                        CustomerProfile,
                        ICAO});
            return ((Conditions)(results[0]));
        }
        
        public void GetAirfieldWxAsync(CustomerProfile CustomerProfile, string ICAO) {
            this.GetAirfieldWxAsync(CustomerProfile, ICAO, null);
        }
        
        public void GetAirfieldWxAsync(CustomerProfile CustomerProfile, string ICAO, object userState) {
            if ((this.GetAirfieldWxOperationCompleted == null)) {
                this.GetAirfieldWxOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAirfieldWxOperationCompleted);
            }
            this.InvokeAsync("GetAirfieldWx", new object[] {
                        CustomerProfile,
                        ICAO}, this.GetAirfieldWxOperationCompleted, userState);
        }
        
        private void OnGetAirfieldWxOperationCompleted(object arg) {
            if ((this.GetAirfieldWxCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAirfieldWxCompleted(this, new GetAirfieldWxCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetAirfieldNew", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Airfield GetAirfieldNew(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight, tKiloPounds Units) {
            object[] results = this.Invoke("GetAirfieldNew", new object[] {
                        CustomerProfile,
                        ICAO,
                        PhaseFlight,
                        Units});
            return ((Airfield)(results[0]));
        }
        
        public void GetAirfieldNewAsync(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight, tKiloPounds Units) {
            this.GetAirfieldNewAsync(CustomerProfile, ICAO, PhaseFlight, Units, null);
        }
        
        public void GetAirfieldNewAsync(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight, tKiloPounds Units, object userState) {
            if ((this.GetAirfieldNewOperationCompleted == null)) {
                this.GetAirfieldNewOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAirfieldNewOperationCompleted);
            }
            this.InvokeAsync("GetAirfieldNew", new object[] {
                        CustomerProfile,
                        ICAO,
                        PhaseFlight,
                        Units}, this.GetAirfieldNewOperationCompleted, userState);
        }
        
        private void OnGetAirfieldNewOperationCompleted(object arg) {
            if ((this.GetAirfieldNewCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAirfieldNewCompleted(this, new GetAirfieldNewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetAirfield", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Airfield GetAirfield(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight) {
            object[] results = this.Invoke("GetAirfield", new object[] {
                        CustomerProfile,
                        ICAO,
                        PhaseFlight});
            return ((Airfield)(results[0]));
        }
        
        public void GetAirfieldAsync(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight) {
            this.GetAirfieldAsync(CustomerProfile, ICAO, PhaseFlight, null);
        }
        
        public void GetAirfieldAsync(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight, object userState) {
            if ((this.GetAirfieldOperationCompleted == null)) {
                this.GetAirfieldOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAirfieldOperationCompleted);
            }
            this.InvokeAsync("GetAirfield", new object[] {
                        CustomerProfile,
                        ICAO,
                        PhaseFlight}, this.GetAirfieldOperationCompleted, userState);
        }
        
        private void OnGetAirfieldOperationCompleted(object arg) {
            if ((this.GetAirfieldCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAirfieldCompleted(this, new GetAirfieldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetAirfieldWithDPNew", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Airfield GetAirfieldWithDPNew(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight, tKiloPounds Units) {
            object[] results = this.Invoke("GetAirfieldWithDPNew", new object[] {
                        CustomerProfile,
                        ICAO,
                        PhaseFlight,
                        Units});
            return ((Airfield)(results[0]));
        }
        
        public void GetAirfieldWithDPNewAsync(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight, tKiloPounds Units) {
            this.GetAirfieldWithDPNewAsync(CustomerProfile, ICAO, PhaseFlight, Units, null);
        }
        
        public void GetAirfieldWithDPNewAsync(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight, tKiloPounds Units, object userState) {
            if ((this.GetAirfieldWithDPNewOperationCompleted == null)) {
                this.GetAirfieldWithDPNewOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAirfieldWithDPNewOperationCompleted);
            }
            this.InvokeAsync("GetAirfieldWithDPNew", new object[] {
                        CustomerProfile,
                        ICAO,
                        PhaseFlight,
                        Units}, this.GetAirfieldWithDPNewOperationCompleted, userState);
        }
        
        private void OnGetAirfieldWithDPNewOperationCompleted(object arg) {
            if ((this.GetAirfieldWithDPNewCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAirfieldWithDPNewCompleted(this, new GetAirfieldWithDPNewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetAirfieldWithDP", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Airfield GetAirfieldWithDP(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight) {
            object[] results = this.Invoke("GetAirfieldWithDP", new object[] {
                        CustomerProfile,
                        ICAO,
                        PhaseFlight});
            return ((Airfield)(results[0]));
        }
        
        public void GetAirfieldWithDPAsync(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight) {
            this.GetAirfieldWithDPAsync(CustomerProfile, ICAO, PhaseFlight, null);
        }
        
        public void GetAirfieldWithDPAsync(CustomerProfile CustomerProfile, string ICAO, string PhaseFlight, object userState) {
            if ((this.GetAirfieldWithDPOperationCompleted == null)) {
                this.GetAirfieldWithDPOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAirfieldWithDPOperationCompleted);
            }
            this.InvokeAsync("GetAirfieldWithDP", new object[] {
                        CustomerProfile,
                        ICAO,
                        PhaseFlight}, this.GetAirfieldWithDPOperationCompleted, userState);
        }
        
        private void OnGetAirfieldWithDPOperationCompleted(object arg) {
            if ((this.GetAirfieldWithDPCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAirfieldWithDPCompleted(this, new GetAirfieldWithDPCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetNOTAMS", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetNOTAMS(CustomerProfile CustomerProfile, string ICAO) {
            object[] results = this.Invoke("GetNOTAMS", new object[] {
                        CustomerProfile,
                        ICAO});
            return ((string)(results[0]));
        }
        
        public void GetNOTAMSAsync(CustomerProfile CustomerProfile, string ICAO) {
            this.GetNOTAMSAsync(CustomerProfile, ICAO, null);
        }
        
        public void GetNOTAMSAsync(CustomerProfile CustomerProfile, string ICAO, object userState) {
            if ((this.GetNOTAMSOperationCompleted == null)) {
                this.GetNOTAMSOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetNOTAMSOperationCompleted);
            }
            this.InvokeAsync("GetNOTAMS", new object[] {
                        CustomerProfile,
                        ICAO}, this.GetNOTAMSOperationCompleted, userState);
        }
        
        private void OnGetNOTAMSOperationCompleted(object arg) {
            if ((this.GetNOTAMSCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetNOTAMSCompleted(this, new GetNOTAMSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetJob", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Job GetJob(CustomerProfile CustomerProfile, string JobNumber) {
            object[] results = this.Invoke("GetJob", new object[] {
                        CustomerProfile,
                        JobNumber});
            return ((Job)(results[0]));
        }
        
        public void GetJobAsync(CustomerProfile CustomerProfile, string JobNumber) {
            this.GetJobAsync(CustomerProfile, JobNumber, null);
        }
        
        public void GetJobAsync(CustomerProfile CustomerProfile, string JobNumber, object userState) {
            if ((this.GetJobOperationCompleted == null)) {
                this.GetJobOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetJobOperationCompleted);
            }
            this.InvokeAsync("GetJob", new object[] {
                        CustomerProfile,
                        JobNumber}, this.GetJobOperationCompleted, userState);
        }
        
        private void OnGetJobOperationCompleted(object arg) {
            if ((this.GetJobCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetJobCompleted(this, new GetJobCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/AddTempShortenedRunwayToAirfield", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Airfield AddTempShortenedRunwayToAirfield(CustomerProfile CustomerProfile, Airfield objAirfield, string NewRunway, string ShortenRunway, int ShortenLength, string ShortenEnd, tKiloPounds Units) {
            object[] results = this.Invoke("AddTempShortenedRunwayToAirfield", new object[] {
                        CustomerProfile,
                        objAirfield,
                        NewRunway,
                        ShortenRunway,
                        ShortenLength,
                        ShortenEnd,
                        Units});
            return ((Airfield)(results[0]));
        }
        
        public void AddTempShortenedRunwayToAirfieldAsync(CustomerProfile CustomerProfile, Airfield objAirfield, string NewRunway, string ShortenRunway, int ShortenLength, string ShortenEnd, tKiloPounds Units) {
            this.AddTempShortenedRunwayToAirfieldAsync(CustomerProfile, objAirfield, NewRunway, ShortenRunway, ShortenLength, ShortenEnd, Units, null);
        }
        
        public void AddTempShortenedRunwayToAirfieldAsync(CustomerProfile CustomerProfile, Airfield objAirfield, string NewRunway, string ShortenRunway, int ShortenLength, string ShortenEnd, tKiloPounds Units, object userState) {
            if ((this.AddTempShortenedRunwayToAirfieldOperationCompleted == null)) {
                this.AddTempShortenedRunwayToAirfieldOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddTempShortenedRunwayToAirfieldOperationCompleted);
            }
            this.InvokeAsync("AddTempShortenedRunwayToAirfield", new object[] {
                        CustomerProfile,
                        objAirfield,
                        NewRunway,
                        ShortenRunway,
                        ShortenLength,
                        ShortenEnd,
                        Units}, this.AddTempShortenedRunwayToAirfieldOperationCompleted, userState);
        }
        
        private void OnAddTempShortenedRunwayToAirfieldOperationCompleted(object arg) {
            if ((this.AddTempShortenedRunwayToAirfieldCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddTempShortenedRunwayToAirfieldCompleted(this, new AddTempShortenedRunwayToAirfieldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/CreateTempShortenedRunway", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Runway CreateTempShortenedRunway(CustomerProfile CustomerProfile, Airfield objAirfield, string NewRunway, string ShortenRunway, int ShortenLength, string ShortenEnd) {
            object[] results = this.Invoke("CreateTempShortenedRunway", new object[] {
                        CustomerProfile,
                        objAirfield,
                        NewRunway,
                        ShortenRunway,
                        ShortenLength,
                        ShortenEnd});
            return ((Runway)(results[0]));
        }
        
        public void CreateTempShortenedRunwayAsync(CustomerProfile CustomerProfile, Airfield objAirfield, string NewRunway, string ShortenRunway, int ShortenLength, string ShortenEnd) {
            this.CreateTempShortenedRunwayAsync(CustomerProfile, objAirfield, NewRunway, ShortenRunway, ShortenLength, ShortenEnd, null);
        }
        
        public void CreateTempShortenedRunwayAsync(CustomerProfile CustomerProfile, Airfield objAirfield, string NewRunway, string ShortenRunway, int ShortenLength, string ShortenEnd, object userState) {
            if ((this.CreateTempShortenedRunwayOperationCompleted == null)) {
                this.CreateTempShortenedRunwayOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCreateTempShortenedRunwayOperationCompleted);
            }
            this.InvokeAsync("CreateTempShortenedRunway", new object[] {
                        CustomerProfile,
                        objAirfield,
                        NewRunway,
                        ShortenRunway,
                        ShortenLength,
                        ShortenEnd}, this.CreateTempShortenedRunwayOperationCompleted, userState);
        }
        
        private void OnCreateTempShortenedRunwayOperationCompleted(object arg) {
            if ((this.CreateTempShortenedRunwayCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CreateTempShortenedRunwayCompleted(this, new CreateTempShortenedRunwayCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysis", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Analysis[] RunAnalysis(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield Airfield, string PhaseFlight) {
            object[] results = this.Invoke("RunAnalysis", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        Airfield,
                        PhaseFlight});
            return ((Analysis[])(results[0]));
        }
        
        public void RunAnalysisAsync(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield Airfield, string PhaseFlight) {
            this.RunAnalysisAsync(CustomerProfile, JobNumber, Tail, Airfield, PhaseFlight, null);
        }
        
        public void RunAnalysisAsync(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield Airfield, string PhaseFlight, object userState) {
            if ((this.RunAnalysisOperationCompleted == null)) {
                this.RunAnalysisOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisOperationCompleted);
            }
            this.InvokeAsync("RunAnalysis", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        Airfield,
                        PhaseFlight}, this.RunAnalysisOperationCompleted, userState);
        }
        
        private void OnRunAnalysisOperationCompleted(object arg) {
            if ((this.RunAnalysisCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisCompleted(this, new RunAnalysisCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisAllRunwaysTOLD", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] RunAnalysisAllRunwaysTOLD(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight) {
            object[] results = this.Invoke("RunAnalysisAllRunwaysTOLD", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        TOAirfield,
                        LDAirfield,
                        TOActualWeight,
                        LDActualWeight});
            return ((byte[])(results[0]));
        }
        
        public void RunAnalysisAllRunwaysTOLDAsync(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight) {
            this.RunAnalysisAllRunwaysTOLDAsync(CustomerProfile, JobNumber, Tail, TOAirfield, LDAirfield, TOActualWeight, LDActualWeight, null);
        }
        
        public void RunAnalysisAllRunwaysTOLDAsync(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight, object userState) {
            if ((this.RunAnalysisAllRunwaysTOLDOperationCompleted == null)) {
                this.RunAnalysisAllRunwaysTOLDOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisAllRunwaysTOLDOperationCompleted);
            }
            this.InvokeAsync("RunAnalysisAllRunwaysTOLD", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        TOAirfield,
                        LDAirfield,
                        TOActualWeight,
                        LDActualWeight}, this.RunAnalysisAllRunwaysTOLDOperationCompleted, userState);
        }
        
        private void OnRunAnalysisAllRunwaysTOLDOperationCompleted(object arg) {
            if ((this.RunAnalysisAllRunwaysTOLDCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisAllRunwaysTOLDCompleted(this, new RunAnalysisAllRunwaysTOLDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisAllRunwaysTOLD3", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] RunAnalysisAllRunwaysTOLD3(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight, EmergencyReturnInput EmergencyReturnInput) {
            object[] results = this.Invoke("RunAnalysisAllRunwaysTOLD3", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        TOAirfield,
                        LDAirfield,
                        TOActualWeight,
                        LDActualWeight,
                        EmergencyReturnInput});
            return ((byte[])(results[0]));
        }
        
        public void RunAnalysisAllRunwaysTOLD3Async(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight, EmergencyReturnInput EmergencyReturnInput) {
            this.RunAnalysisAllRunwaysTOLD3Async(CustomerProfile, JobNumber, Tail, TOAirfield, LDAirfield, TOActualWeight, LDActualWeight, EmergencyReturnInput, null);
        }
        
        public void RunAnalysisAllRunwaysTOLD3Async(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight, EmergencyReturnInput EmergencyReturnInput, object userState) {
            if ((this.RunAnalysisAllRunwaysTOLD3OperationCompleted == null)) {
                this.RunAnalysisAllRunwaysTOLD3OperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisAllRunwaysTOLD3OperationCompleted);
            }
            this.InvokeAsync("RunAnalysisAllRunwaysTOLD3", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        TOAirfield,
                        LDAirfield,
                        TOActualWeight,
                        LDActualWeight,
                        EmergencyReturnInput}, this.RunAnalysisAllRunwaysTOLD3OperationCompleted, userState);
        }
        
        private void OnRunAnalysisAllRunwaysTOLD3OperationCompleted(object arg) {
            if ((this.RunAnalysisAllRunwaysTOLD3Completed != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisAllRunwaysTOLD3Completed(this, new RunAnalysisAllRunwaysTOLD3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisAllRunwaysTOLD2", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] RunAnalysisAllRunwaysTOLD2(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight, EmergencyReturnInput EmergencyReturnInput) {
            object[] results = this.Invoke("RunAnalysisAllRunwaysTOLD2", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        TOAirfield,
                        LDAirfield,
                        TOActualWeight,
                        LDActualWeight,
                        EmergencyReturnInput});
            return ((byte[])(results[0]));
        }
        
        public void RunAnalysisAllRunwaysTOLD2Async(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight, EmergencyReturnInput EmergencyReturnInput) {
            this.RunAnalysisAllRunwaysTOLD2Async(CustomerProfile, JobNumber, Tail, TOAirfield, LDAirfield, TOActualWeight, LDActualWeight, EmergencyReturnInput, null);
        }
        
        public void RunAnalysisAllRunwaysTOLD2Async(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield TOAirfield, Airfield LDAirfield, long TOActualWeight, long LDActualWeight, EmergencyReturnInput EmergencyReturnInput, object userState) {
            if ((this.RunAnalysisAllRunwaysTOLD2OperationCompleted == null)) {
                this.RunAnalysisAllRunwaysTOLD2OperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisAllRunwaysTOLD2OperationCompleted);
            }
            this.InvokeAsync("RunAnalysisAllRunwaysTOLD2", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        TOAirfield,
                        LDAirfield,
                        TOActualWeight,
                        LDActualWeight,
                        EmergencyReturnInput}, this.RunAnalysisAllRunwaysTOLD2OperationCompleted, userState);
        }
        
        private void OnRunAnalysisAllRunwaysTOLD2OperationCompleted(object arg) {
            if ((this.RunAnalysisAllRunwaysTOLD2Completed != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisAllRunwaysTOLD2Completed(this, new RunAnalysisAllRunwaysTOLD2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisAllRunwaysTOLDTakeoff", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ReportData RunAnalysisAllRunwaysTOLDTakeoff(CustomerProfile CustomerProfile, PerfTail Tail, Airfield TOAirfield, long TOActualWeight, EmergencyReturnInput EmergencyReturnInput, int PageOffset, bool PageBySection) {
            object[] results = this.Invoke("RunAnalysisAllRunwaysTOLDTakeoff", new object[] {
                        CustomerProfile,
                        Tail,
                        TOAirfield,
                        TOActualWeight,
                        EmergencyReturnInput,
                        PageOffset,
                        PageBySection});
            return ((ReportData)(results[0]));
        }
        
        public void RunAnalysisAllRunwaysTOLDTakeoffAsync(CustomerProfile CustomerProfile, PerfTail Tail, Airfield TOAirfield, long TOActualWeight, EmergencyReturnInput EmergencyReturnInput, int PageOffset, bool PageBySection) {
            this.RunAnalysisAllRunwaysTOLDTakeoffAsync(CustomerProfile, Tail, TOAirfield, TOActualWeight, EmergencyReturnInput, PageOffset, PageBySection, null);
        }
        
        public void RunAnalysisAllRunwaysTOLDTakeoffAsync(CustomerProfile CustomerProfile, PerfTail Tail, Airfield TOAirfield, long TOActualWeight, EmergencyReturnInput EmergencyReturnInput, int PageOffset, bool PageBySection, object userState) {
            if ((this.RunAnalysisAllRunwaysTOLDTakeoffOperationCompleted == null)) {
                this.RunAnalysisAllRunwaysTOLDTakeoffOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisAllRunwaysTOLDTakeoffOperationCompleted);
            }
            this.InvokeAsync("RunAnalysisAllRunwaysTOLDTakeoff", new object[] {
                        CustomerProfile,
                        Tail,
                        TOAirfield,
                        TOActualWeight,
                        EmergencyReturnInput,
                        PageOffset,
                        PageBySection}, this.RunAnalysisAllRunwaysTOLDTakeoffOperationCompleted, userState);
        }
        
        private void OnRunAnalysisAllRunwaysTOLDTakeoffOperationCompleted(object arg) {
            if ((this.RunAnalysisAllRunwaysTOLDTakeoffCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisAllRunwaysTOLDTakeoffCompleted(this, new RunAnalysisAllRunwaysTOLDTakeoffCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisAllRunwaysTOLDLanding", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ReportData RunAnalysisAllRunwaysTOLDLanding(CustomerProfile CustomerProfile, PerfTail Tail, Airfield LDAirfield, long LDActualWeight, int PageOffset, bool PageBySection) {
            object[] results = this.Invoke("RunAnalysisAllRunwaysTOLDLanding", new object[] {
                        CustomerProfile,
                        Tail,
                        LDAirfield,
                        LDActualWeight,
                        PageOffset,
                        PageBySection});
            return ((ReportData)(results[0]));
        }
        
        public void RunAnalysisAllRunwaysTOLDLandingAsync(CustomerProfile CustomerProfile, PerfTail Tail, Airfield LDAirfield, long LDActualWeight, int PageOffset, bool PageBySection) {
            this.RunAnalysisAllRunwaysTOLDLandingAsync(CustomerProfile, Tail, LDAirfield, LDActualWeight, PageOffset, PageBySection, null);
        }
        
        public void RunAnalysisAllRunwaysTOLDLandingAsync(CustomerProfile CustomerProfile, PerfTail Tail, Airfield LDAirfield, long LDActualWeight, int PageOffset, bool PageBySection, object userState) {
            if ((this.RunAnalysisAllRunwaysTOLDLandingOperationCompleted == null)) {
                this.RunAnalysisAllRunwaysTOLDLandingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisAllRunwaysTOLDLandingOperationCompleted);
            }
            this.InvokeAsync("RunAnalysisAllRunwaysTOLDLanding", new object[] {
                        CustomerProfile,
                        Tail,
                        LDAirfield,
                        LDActualWeight,
                        PageOffset,
                        PageBySection}, this.RunAnalysisAllRunwaysTOLDLandingOperationCompleted, userState);
        }
        
        private void OnRunAnalysisAllRunwaysTOLDLandingOperationCompleted(object arg) {
            if ((this.RunAnalysisAllRunwaysTOLDLandingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisAllRunwaysTOLDLandingCompleted(this, new RunAnalysisAllRunwaysTOLDLandingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisAllRunwaysER", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ReportData RunAnalysisAllRunwaysER(CustomerProfile CustomerProfile, PerfTail Tail, Airfield ERAirfield, long ERActualWeight, int PageOffset, bool PageBySection) {
            object[] results = this.Invoke("RunAnalysisAllRunwaysER", new object[] {
                        CustomerProfile,
                        Tail,
                        ERAirfield,
                        ERActualWeight,
                        PageOffset,
                        PageBySection});
            return ((ReportData)(results[0]));
        }
        
        public void RunAnalysisAllRunwaysERAsync(CustomerProfile CustomerProfile, PerfTail Tail, Airfield ERAirfield, long ERActualWeight, int PageOffset, bool PageBySection) {
            this.RunAnalysisAllRunwaysERAsync(CustomerProfile, Tail, ERAirfield, ERActualWeight, PageOffset, PageBySection, null);
        }
        
        public void RunAnalysisAllRunwaysERAsync(CustomerProfile CustomerProfile, PerfTail Tail, Airfield ERAirfield, long ERActualWeight, int PageOffset, bool PageBySection, object userState) {
            if ((this.RunAnalysisAllRunwaysEROperationCompleted == null)) {
                this.RunAnalysisAllRunwaysEROperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisAllRunwaysEROperationCompleted);
            }
            this.InvokeAsync("RunAnalysisAllRunwaysER", new object[] {
                        CustomerProfile,
                        Tail,
                        ERAirfield,
                        ERActualWeight,
                        PageOffset,
                        PageBySection}, this.RunAnalysisAllRunwaysEROperationCompleted, userState);
        }
        
        private void OnRunAnalysisAllRunwaysEROperationCompleted(object arg) {
            if ((this.RunAnalysisAllRunwaysERCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisAllRunwaysERCompleted(this, new RunAnalysisAllRunwaysERCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisAllRunwaysTOLDAlternate", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ReportData RunAnalysisAllRunwaysTOLDAlternate(CustomerProfile CustomerProfile, PerfTail Tail, Airfield AlternateAirfield, long LDActualWeight, bool DepartureAlternate, int AlternateNumber, int PageOffset, bool PageBySection) {
            object[] results = this.Invoke("RunAnalysisAllRunwaysTOLDAlternate", new object[] {
                        CustomerProfile,
                        Tail,
                        AlternateAirfield,
                        LDActualWeight,
                        DepartureAlternate,
                        AlternateNumber,
                        PageOffset,
                        PageBySection});
            return ((ReportData)(results[0]));
        }
        
        public void RunAnalysisAllRunwaysTOLDAlternateAsync(CustomerProfile CustomerProfile, PerfTail Tail, Airfield AlternateAirfield, long LDActualWeight, bool DepartureAlternate, int AlternateNumber, int PageOffset, bool PageBySection) {
            this.RunAnalysisAllRunwaysTOLDAlternateAsync(CustomerProfile, Tail, AlternateAirfield, LDActualWeight, DepartureAlternate, AlternateNumber, PageOffset, PageBySection, null);
        }
        
        public void RunAnalysisAllRunwaysTOLDAlternateAsync(CustomerProfile CustomerProfile, PerfTail Tail, Airfield AlternateAirfield, long LDActualWeight, bool DepartureAlternate, int AlternateNumber, int PageOffset, bool PageBySection, object userState) {
            if ((this.RunAnalysisAllRunwaysTOLDAlternateOperationCompleted == null)) {
                this.RunAnalysisAllRunwaysTOLDAlternateOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisAllRunwaysTOLDAlternateOperationCompleted);
            }
            this.InvokeAsync("RunAnalysisAllRunwaysTOLDAlternate", new object[] {
                        CustomerProfile,
                        Tail,
                        AlternateAirfield,
                        LDActualWeight,
                        DepartureAlternate,
                        AlternateNumber,
                        PageOffset,
                        PageBySection}, this.RunAnalysisAllRunwaysTOLDAlternateOperationCompleted, userState);
        }
        
        private void OnRunAnalysisAllRunwaysTOLDAlternateOperationCompleted(object arg) {
            if ((this.RunAnalysisAllRunwaysTOLDAlternateCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisAllRunwaysTOLDAlternateCompleted(this, new RunAnalysisAllRunwaysTOLDAlternateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetPerfAircraft", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PerfAircraft[] GetPerfAircraft(CustomerProfile CustomerProfile) {
            object[] results = this.Invoke("GetPerfAircraft", new object[] {
                        CustomerProfile});
            return ((PerfAircraft[])(results[0]));
        }
        
        public void GetPerfAircraftAsync(CustomerProfile CustomerProfile) {
            this.GetPerfAircraftAsync(CustomerProfile, null);
        }
        
        public void GetPerfAircraftAsync(CustomerProfile CustomerProfile, object userState) {
            if ((this.GetPerfAircraftOperationCompleted == null)) {
                this.GetPerfAircraftOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetPerfAircraftOperationCompleted);
            }
            this.InvokeAsync("GetPerfAircraft", new object[] {
                        CustomerProfile}, this.GetPerfAircraftOperationCompleted, userState);
        }
        
        private void OnGetPerfAircraftOperationCompleted(object arg) {
            if ((this.GetPerfAircraftCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetPerfAircraftCompleted(this, new GetPerfAircraftCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/CheckAirfield", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool CheckAirfield(CustomerProfile CustomerProfile, string ICAO) {
            object[] results = this.Invoke("CheckAirfield", new object[] {
                        CustomerProfile,
                        ICAO});
            return ((bool)(results[0]));
        }
        
        public void CheckAirfieldAsync(CustomerProfile CustomerProfile, string ICAO) {
            this.CheckAirfieldAsync(CustomerProfile, ICAO, null);
        }
        
        public void CheckAirfieldAsync(CustomerProfile CustomerProfile, string ICAO, object userState) {
            if ((this.CheckAirfieldOperationCompleted == null)) {
                this.CheckAirfieldOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCheckAirfieldOperationCompleted);
            }
            this.InvokeAsync("CheckAirfield", new object[] {
                        CustomerProfile,
                        ICAO}, this.CheckAirfieldOperationCompleted, userState);
        }
        
        private void OnCheckAirfieldOperationCompleted(object arg) {
            if ((this.CheckAirfieldCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CheckAirfieldCompleted(this, new CheckAirfieldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunVSpeedsParams", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public VSpeeds1 RunVSpeedsParams(CustomerProfile CustomerProfile, PerfTail Tail, long ActualWeight, double VRAT, double SPDimp, Runway DeptRunway, Conditions Conditions, Flap Flap, long WeightLimit) {
            object[] results = this.Invoke("RunVSpeedsParams", new object[] {
                        CustomerProfile,
                        Tail,
                        ActualWeight,
                        VRAT,
                        SPDimp,
                        DeptRunway,
                        Conditions,
                        Flap,
                        WeightLimit});
            return ((VSpeeds1)(results[0]));
        }
        
        public void RunVSpeedsParamsAsync(CustomerProfile CustomerProfile, PerfTail Tail, long ActualWeight, double VRAT, double SPDimp, Runway DeptRunway, Conditions Conditions, Flap Flap, long WeightLimit) {
            this.RunVSpeedsParamsAsync(CustomerProfile, Tail, ActualWeight, VRAT, SPDimp, DeptRunway, Conditions, Flap, WeightLimit, null);
        }
        
        public void RunVSpeedsParamsAsync(CustomerProfile CustomerProfile, PerfTail Tail, long ActualWeight, double VRAT, double SPDimp, Runway DeptRunway, Conditions Conditions, Flap Flap, long WeightLimit, object userState) {
            if ((this.RunVSpeedsParamsOperationCompleted == null)) {
                this.RunVSpeedsParamsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunVSpeedsParamsOperationCompleted);
            }
            this.InvokeAsync("RunVSpeedsParams", new object[] {
                        CustomerProfile,
                        Tail,
                        ActualWeight,
                        VRAT,
                        SPDimp,
                        DeptRunway,
                        Conditions,
                        Flap,
                        WeightLimit}, this.RunVSpeedsParamsOperationCompleted, userState);
        }
        
        private void OnRunVSpeedsParamsOperationCompleted(object arg) {
            if ((this.RunVSpeedsParamsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunVSpeedsParamsCompleted(this, new RunVSpeedsParamsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunVSpeedsParams3", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public VSpeeds1 RunVSpeedsParams3(CustomerProfile CustomerProfile, PerfTail Tail, long ActualWeight, double VRAT, double SPDimp, Runway DeptRunway, Conditions Conditions, Flap Flap, long WeightLimit, EmergencyReturnInput EmergencyReturnInput) {
            object[] results = this.Invoke("RunVSpeedsParams3", new object[] {
                        CustomerProfile,
                        Tail,
                        ActualWeight,
                        VRAT,
                        SPDimp,
                        DeptRunway,
                        Conditions,
                        Flap,
                        WeightLimit,
                        EmergencyReturnInput});
            return ((VSpeeds1)(results[0]));
        }
        
        public void RunVSpeedsParams3Async(CustomerProfile CustomerProfile, PerfTail Tail, long ActualWeight, double VRAT, double SPDimp, Runway DeptRunway, Conditions Conditions, Flap Flap, long WeightLimit, EmergencyReturnInput EmergencyReturnInput) {
            this.RunVSpeedsParams3Async(CustomerProfile, Tail, ActualWeight, VRAT, SPDimp, DeptRunway, Conditions, Flap, WeightLimit, EmergencyReturnInput, null);
        }
        
        public void RunVSpeedsParams3Async(CustomerProfile CustomerProfile, PerfTail Tail, long ActualWeight, double VRAT, double SPDimp, Runway DeptRunway, Conditions Conditions, Flap Flap, long WeightLimit, EmergencyReturnInput EmergencyReturnInput, object userState) {
            if ((this.RunVSpeedsParams3OperationCompleted == null)) {
                this.RunVSpeedsParams3OperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunVSpeedsParams3OperationCompleted);
            }
            this.InvokeAsync("RunVSpeedsParams3", new object[] {
                        CustomerProfile,
                        Tail,
                        ActualWeight,
                        VRAT,
                        SPDimp,
                        DeptRunway,
                        Conditions,
                        Flap,
                        WeightLimit,
                        EmergencyReturnInput}, this.RunVSpeedsParams3OperationCompleted, userState);
        }
        
        private void OnRunVSpeedsParams3OperationCompleted(object arg) {
            if ((this.RunVSpeedsParams3Completed != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunVSpeedsParams3Completed(this, new RunVSpeedsParams3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunVSpeeds", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public VSpeeds1 RunVSpeeds(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis) {
            object[] results = this.Invoke("RunVSpeeds", new object[] {
                        CustomerProfile,
                        ActualWeight,
                        DeptAnalysis});
            return ((VSpeeds1)(results[0]));
        }
        
        public void RunVSpeedsAsync(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis) {
            this.RunVSpeedsAsync(CustomerProfile, ActualWeight, DeptAnalysis, null);
        }
        
        public void RunVSpeedsAsync(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis, object userState) {
            if ((this.RunVSpeedsOperationCompleted == null)) {
                this.RunVSpeedsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunVSpeedsOperationCompleted);
            }
            this.InvokeAsync("RunVSpeeds", new object[] {
                        CustomerProfile,
                        ActualWeight,
                        DeptAnalysis}, this.RunVSpeedsOperationCompleted, userState);
        }
        
        private void OnRunVSpeedsOperationCompleted(object arg) {
            if ((this.RunVSpeedsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunVSpeedsCompleted(this, new RunVSpeedsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunVSpeeds3", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public VSpeeds1 RunVSpeeds3(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis, EmergencyReturnInput EmergencyReturnInput) {
            object[] results = this.Invoke("RunVSpeeds3", new object[] {
                        CustomerProfile,
                        ActualWeight,
                        DeptAnalysis,
                        EmergencyReturnInput});
            return ((VSpeeds1)(results[0]));
        }
        
        public void RunVSpeeds3Async(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis, EmergencyReturnInput EmergencyReturnInput) {
            this.RunVSpeeds3Async(CustomerProfile, ActualWeight, DeptAnalysis, EmergencyReturnInput, null);
        }
        
        public void RunVSpeeds3Async(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis, EmergencyReturnInput EmergencyReturnInput, object userState) {
            if ((this.RunVSpeeds3OperationCompleted == null)) {
                this.RunVSpeeds3OperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunVSpeeds3OperationCompleted);
            }
            this.InvokeAsync("RunVSpeeds3", new object[] {
                        CustomerProfile,
                        ActualWeight,
                        DeptAnalysis,
                        EmergencyReturnInput}, this.RunVSpeeds3OperationCompleted, userState);
        }
        
        private void OnRunVSpeeds3OperationCompleted(object arg) {
            if ((this.RunVSpeeds3Completed != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunVSpeeds3Completed(this, new RunVSpeeds3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunVSpeeds2", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public VSpeeds1 RunVSpeeds2(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis, string LevelOffHeight, EmergencyReturnInput EmergencyReturnInput) {
            object[] results = this.Invoke("RunVSpeeds2", new object[] {
                        CustomerProfile,
                        ActualWeight,
                        DeptAnalysis,
                        LevelOffHeight,
                        EmergencyReturnInput});
            return ((VSpeeds1)(results[0]));
        }
        
        public void RunVSpeeds2Async(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis, string LevelOffHeight, EmergencyReturnInput EmergencyReturnInput) {
            this.RunVSpeeds2Async(CustomerProfile, ActualWeight, DeptAnalysis, LevelOffHeight, EmergencyReturnInput, null);
        }
        
        public void RunVSpeeds2Async(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis, string LevelOffHeight, EmergencyReturnInput EmergencyReturnInput, object userState) {
            if ((this.RunVSpeeds2OperationCompleted == null)) {
                this.RunVSpeeds2OperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunVSpeeds2OperationCompleted);
            }
            this.InvokeAsync("RunVSpeeds2", new object[] {
                        CustomerProfile,
                        ActualWeight,
                        DeptAnalysis,
                        LevelOffHeight,
                        EmergencyReturnInput}, this.RunVSpeeds2OperationCompleted, userState);
        }
        
        private void OnRunVSpeeds2OperationCompleted(object arg) {
            if ((this.RunVSpeeds2Completed != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunVSpeeds2Completed(this, new RunVSpeeds2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunEmergencyReturn", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public EmergencyReturnResult RunEmergencyReturn(CustomerProfile CustomerProfile, PerfTail Tail, Runway Runway, Conditions Conditions, long ActualWeight) {
            object[] results = this.Invoke("RunEmergencyReturn", new object[] {
                        CustomerProfile,
                        Tail,
                        Runway,
                        Conditions,
                        ActualWeight});
            return ((EmergencyReturnResult)(results[0]));
        }
        
        public void RunEmergencyReturnAsync(CustomerProfile CustomerProfile, PerfTail Tail, Runway Runway, Conditions Conditions, long ActualWeight) {
            this.RunEmergencyReturnAsync(CustomerProfile, Tail, Runway, Conditions, ActualWeight, null);
        }
        
        public void RunEmergencyReturnAsync(CustomerProfile CustomerProfile, PerfTail Tail, Runway Runway, Conditions Conditions, long ActualWeight, object userState) {
            if ((this.RunEmergencyReturnOperationCompleted == null)) {
                this.RunEmergencyReturnOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunEmergencyReturnOperationCompleted);
            }
            this.InvokeAsync("RunEmergencyReturn", new object[] {
                        CustomerProfile,
                        Tail,
                        Runway,
                        Conditions,
                        ActualWeight}, this.RunEmergencyReturnOperationCompleted, userState);
        }
        
        private void OnRunEmergencyReturnOperationCompleted(object arg) {
            if ((this.RunEmergencyReturnCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunEmergencyReturnCompleted(this, new RunEmergencyReturnCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunRDT", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RDT RunRDT(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis) {
            object[] results = this.Invoke("RunRDT", new object[] {
                        CustomerProfile,
                        ActualWeight,
                        DeptAnalysis});
            return ((RDT)(results[0]));
        }
        
        public void RunRDTAsync(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis) {
            this.RunRDTAsync(CustomerProfile, ActualWeight, DeptAnalysis, null);
        }
        
        public void RunRDTAsync(CustomerProfile CustomerProfile, long ActualWeight, Analysis DeptAnalysis, object userState) {
            if ((this.RunRDTOperationCompleted == null)) {
                this.RunRDTOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunRDTOperationCompleted);
            }
            this.InvokeAsync("RunRDT", new object[] {
                        CustomerProfile,
                        ActualWeight,
                        DeptAnalysis}, this.RunRDTOperationCompleted, userState);
        }
        
        private void OnRunRDTOperationCompleted(object arg) {
            if ((this.RunRDTCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunRDTCompleted(this, new RunRDTCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunCalcLDDistance", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public LDDistance RunCalcLDDistance(CustomerProfile CustomerProfile, PerfTail Tail, Flap SelectedFlap, Runway Runway, Conditions Conditions, long ActualWeight, long LimitWeight) {
            object[] results = this.Invoke("RunCalcLDDistance", new object[] {
                        CustomerProfile,
                        Tail,
                        SelectedFlap,
                        Runway,
                        Conditions,
                        ActualWeight,
                        LimitWeight});
            return ((LDDistance)(results[0]));
        }
        
        public void RunCalcLDDistanceAsync(CustomerProfile CustomerProfile, PerfTail Tail, Flap SelectedFlap, Runway Runway, Conditions Conditions, long ActualWeight, long LimitWeight) {
            this.RunCalcLDDistanceAsync(CustomerProfile, Tail, SelectedFlap, Runway, Conditions, ActualWeight, LimitWeight, null);
        }
        
        public void RunCalcLDDistanceAsync(CustomerProfile CustomerProfile, PerfTail Tail, Flap SelectedFlap, Runway Runway, Conditions Conditions, long ActualWeight, long LimitWeight, object userState) {
            if ((this.RunCalcLDDistanceOperationCompleted == null)) {
                this.RunCalcLDDistanceOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunCalcLDDistanceOperationCompleted);
            }
            this.InvokeAsync("RunCalcLDDistance", new object[] {
                        CustomerProfile,
                        Tail,
                        SelectedFlap,
                        Runway,
                        Conditions,
                        ActualWeight,
                        LimitWeight}, this.RunCalcLDDistanceOperationCompleted, userState);
        }
        
        private void OnRunCalcLDDistanceOperationCompleted(object arg) {
            if ((this.RunCalcLDDistanceCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunCalcLDDistanceCompleted(this, new RunCalcLDDistanceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/Login", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public CustomerProfile Login(string User_Name, string Password) {
            object[] results = this.Invoke("Login", new object[] {
                        User_Name,
                        Password});
            return ((CustomerProfile)(results[0]));
        }
        
        public void LoginAsync(string User_Name, string Password) {
            this.LoginAsync(User_Name, Password, null);
        }
        
        public void LoginAsync(string User_Name, string Password, object userState) {
            if ((this.LoginOperationCompleted == null)) {
                this.LoginOperationCompleted = new System.Threading.SendOrPostCallback(this.OnLoginOperationCompleted);
            }
            this.InvokeAsync("Login", new object[] {
                        User_Name,
                        Password}, this.LoginOperationCompleted, userState);
        }
        
        private void OnLoginOperationCompleted(object arg) {
            if ((this.LoginCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.LoginCompleted(this, new LoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/IsWebServiceAvailable", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool IsWebServiceAvailable() {
            object[] results = this.Invoke("IsWebServiceAvailable", new object[0]);
            return ((bool)(results[0]));
        }
        
        public void IsWebServiceAvailableAsync() {
            this.IsWebServiceAvailableAsync(null);
        }
        
        public void IsWebServiceAvailableAsync(object userState) {
            if ((this.IsWebServiceAvailableOperationCompleted == null)) {
                this.IsWebServiceAvailableOperationCompleted = new System.Threading.SendOrPostCallback(this.OnIsWebServiceAvailableOperationCompleted);
            }
            this.InvokeAsync("IsWebServiceAvailable", new object[0], this.IsWebServiceAvailableOperationCompleted, userState);
        }
        
        private void OnIsWebServiceAvailableOperationCompleted(object arg) {
            if ((this.IsWebServiceAvailableCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.IsWebServiceAvailableCompleted(this, new IsWebServiceAvailableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/LoginInt", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public CustomerProfile LoginInt(string CustomerUser_Name, string IntegratorUser_Name, string Password) {
            object[] results = this.Invoke("LoginInt", new object[] {
                        CustomerUser_Name,
                        IntegratorUser_Name,
                        Password});
            return ((CustomerProfile)(results[0]));
        }
        
        public void LoginIntAsync(string CustomerUser_Name, string IntegratorUser_Name, string Password) {
            this.LoginIntAsync(CustomerUser_Name, IntegratorUser_Name, Password, null);
        }
        
        public void LoginIntAsync(string CustomerUser_Name, string IntegratorUser_Name, string Password, object userState) {
            if ((this.LoginIntOperationCompleted == null)) {
                this.LoginIntOperationCompleted = new System.Threading.SendOrPostCallback(this.OnLoginIntOperationCompleted);
            }
            this.InvokeAsync("LoginInt", new object[] {
                        CustomerUser_Name,
                        IntegratorUser_Name,
                        Password}, this.LoginIntOperationCompleted, userState);
        }
        
        private void OnLoginIntOperationCompleted(object arg) {
            if ((this.LoginIntCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.LoginIntCompleted(this, new LoginIntCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetTailsWithPerformanceOptions", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PerfVersionTail[] GetTailsWithPerformanceOptions(CustomerProfile CustomerProfile) {
            object[] results = this.Invoke("GetTailsWithPerformanceOptions", new object[] {
                        CustomerProfile});
            return ((PerfVersionTail[])(results[0]));
        }
        
        public void GetTailsWithPerformanceOptionsAsync(CustomerProfile CustomerProfile) {
            this.GetTailsWithPerformanceOptionsAsync(CustomerProfile, null);
        }
        
        public void GetTailsWithPerformanceOptionsAsync(CustomerProfile CustomerProfile, object userState) {
            if ((this.GetTailsWithPerformanceOptionsOperationCompleted == null)) {
                this.GetTailsWithPerformanceOptionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetTailsWithPerformanceOptionsOperationCompleted);
            }
            this.InvokeAsync("GetTailsWithPerformanceOptions", new object[] {
                        CustomerProfile}, this.GetTailsWithPerformanceOptionsOperationCompleted, userState);
        }
        
        private void OnGetTailsWithPerformanceOptionsOperationCompleted(object arg) {
            if ((this.GetTailsWithPerformanceOptionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetTailsWithPerformanceOptionsCompleted(this, new GetTailsWithPerformanceOptionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/ConvertWeight", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public long ConvertWeight(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, long InWeight) {
            object[] results = this.Invoke("ConvertWeight", new object[] {
                        CustomerProfile,
                        CustUnits,
                        bFromCustToInt,
                        InWeight});
            return ((long)(results[0]));
        }
        
        public void ConvertWeightAsync(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, long InWeight) {
            this.ConvertWeightAsync(CustomerProfile, CustUnits, bFromCustToInt, InWeight, null);
        }
        
        public void ConvertWeightAsync(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, long InWeight, object userState) {
            if ((this.ConvertWeightOperationCompleted == null)) {
                this.ConvertWeightOperationCompleted = new System.Threading.SendOrPostCallback(this.OnConvertWeightOperationCompleted);
            }
            this.InvokeAsync("ConvertWeight", new object[] {
                        CustomerProfile,
                        CustUnits,
                        bFromCustToInt,
                        InWeight}, this.ConvertWeightOperationCompleted, userState);
        }
        
        private void OnConvertWeightOperationCompleted(object arg) {
            if ((this.ConvertWeightCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ConvertWeightCompleted(this, new ConvertWeightCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/ConvertTail", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PerfTail ConvertTail(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, PerfTail Tail) {
            object[] results = this.Invoke("ConvertTail", new object[] {
                        CustomerProfile,
                        CustUnits,
                        bFromCustToInt,
                        Tail});
            return ((PerfTail)(results[0]));
        }
        
        public void ConvertTailAsync(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, PerfTail Tail) {
            this.ConvertTailAsync(CustomerProfile, CustUnits, bFromCustToInt, Tail, null);
        }
        
        public void ConvertTailAsync(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, PerfTail Tail, object userState) {
            if ((this.ConvertTailOperationCompleted == null)) {
                this.ConvertTailOperationCompleted = new System.Threading.SendOrPostCallback(this.OnConvertTailOperationCompleted);
            }
            this.InvokeAsync("ConvertTail", new object[] {
                        CustomerProfile,
                        CustUnits,
                        bFromCustToInt,
                        Tail}, this.ConvertTailOperationCompleted, userState);
        }
        
        private void OnConvertTailOperationCompleted(object arg) {
            if ((this.ConvertTailCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ConvertTailCompleted(this, new ConvertTailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/ConvertAnalysis", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Analysis ConvertAnalysis(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, Analysis Analysis) {
            object[] results = this.Invoke("ConvertAnalysis", new object[] {
                        CustomerProfile,
                        CustUnits,
                        bFromCustToInt,
                        Analysis});
            return ((Analysis)(results[0]));
        }
        
        public void ConvertAnalysisAsync(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, Analysis Analysis) {
            this.ConvertAnalysisAsync(CustomerProfile, CustUnits, bFromCustToInt, Analysis, null);
        }
        
        public void ConvertAnalysisAsync(CustomerProfile CustomerProfile, tKiloPounds CustUnits, bool bFromCustToInt, Analysis Analysis, object userState) {
            if ((this.ConvertAnalysisOperationCompleted == null)) {
                this.ConvertAnalysisOperationCompleted = new System.Threading.SendOrPostCallback(this.OnConvertAnalysisOperationCompleted);
            }
            this.InvokeAsync("ConvertAnalysis", new object[] {
                        CustomerProfile,
                        CustUnits,
                        bFromCustToInt,
                        Analysis}, this.ConvertAnalysisOperationCompleted, userState);
        }
        
        private void OnConvertAnalysisOperationCompleted(object arg) {
            if ((this.ConvertAnalysisCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ConvertAnalysisCompleted(this, new ConvertAnalysisCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetTailsForOffline", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PerfTail[] GetTailsForOffline(CustomerProfile objCustomerProfile) {
            object[] results = this.Invoke("GetTailsForOffline", new object[] {
                        objCustomerProfile});
            return ((PerfTail[])(results[0]));
        }
        
        public void GetTailsForOfflineAsync(CustomerProfile objCustomerProfile) {
            this.GetTailsForOfflineAsync(objCustomerProfile, null);
        }
        
        public void GetTailsForOfflineAsync(CustomerProfile objCustomerProfile, object userState) {
            if ((this.GetTailsForOfflineOperationCompleted == null)) {
                this.GetTailsForOfflineOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetTailsForOfflineOperationCompleted);
            }
            this.InvokeAsync("GetTailsForOffline", new object[] {
                        objCustomerProfile}, this.GetTailsForOfflineOperationCompleted, userState);
        }
        
        private void OnGetTailsForOfflineOperationCompleted(object arg) {
            if ((this.GetTailsForOfflineCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetTailsForOfflineCompleted(this, new GetTailsForOfflineCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/GetIntegratorOfflineAircraft", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public OfflineAircraft[] GetIntegratorOfflineAircraft(string AcctPrefix, string AcctMask) {
            object[] results = this.Invoke("GetIntegratorOfflineAircraft", new object[] {
                        AcctPrefix,
                        AcctMask});
            return ((OfflineAircraft[])(results[0]));
        }
        
        public void GetIntegratorOfflineAircraftAsync(string AcctPrefix, string AcctMask) {
            this.GetIntegratorOfflineAircraftAsync(AcctPrefix, AcctMask, null);
        }
        
        public void GetIntegratorOfflineAircraftAsync(string AcctPrefix, string AcctMask, object userState) {
            if ((this.GetIntegratorOfflineAircraftOperationCompleted == null)) {
                this.GetIntegratorOfflineAircraftOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetIntegratorOfflineAircraftOperationCompleted);
            }
            this.InvokeAsync("GetIntegratorOfflineAircraft", new object[] {
                        AcctPrefix,
                        AcctMask}, this.GetIntegratorOfflineAircraftOperationCompleted, userState);
        }
        
        private void OnGetIntegratorOfflineAircraftOperationCompleted(object arg) {
            if ((this.GetIntegratorOfflineAircraftCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetIntegratorOfflineAircraftCompleted(this, new GetIntegratorOfflineAircraftCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisMultTemps", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public AnalysisResult[] RunAnalysisMultTemps(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield Airfield, string PhaseFlight, int TempsAboveNBelowTargetTemp, int DegreesCBetweenTemps, double ActualWeight) {
            object[] results = this.Invoke("RunAnalysisMultTemps", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        Airfield,
                        PhaseFlight,
                        TempsAboveNBelowTargetTemp,
                        DegreesCBetweenTemps,
                        ActualWeight});
            return ((AnalysisResult[])(results[0]));
        }
        
        public void RunAnalysisMultTempsAsync(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield Airfield, string PhaseFlight, int TempsAboveNBelowTargetTemp, int DegreesCBetweenTemps, double ActualWeight) {
            this.RunAnalysisMultTempsAsync(CustomerProfile, JobNumber, Tail, Airfield, PhaseFlight, TempsAboveNBelowTargetTemp, DegreesCBetweenTemps, ActualWeight, null);
        }
        
        public void RunAnalysisMultTempsAsync(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, Airfield Airfield, string PhaseFlight, int TempsAboveNBelowTargetTemp, int DegreesCBetweenTemps, double ActualWeight, object userState) {
            if ((this.RunAnalysisMultTempsOperationCompleted == null)) {
                this.RunAnalysisMultTempsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisMultTempsOperationCompleted);
            }
            this.InvokeAsync("RunAnalysisMultTemps", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        Airfield,
                        PhaseFlight,
                        TempsAboveNBelowTargetTemp,
                        DegreesCBetweenTemps,
                        ActualWeight}, this.RunAnalysisMultTempsOperationCompleted, userState);
        }
        
        private void OnRunAnalysisMultTempsOperationCompleted(object arg) {
            if ((this.RunAnalysisMultTempsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisMultTempsCompleted(this, new RunAnalysisMultTempsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunAnalysisAllRunwaysTOLDER", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] RunAnalysisAllRunwaysTOLDER(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, PerfTail ERTail, Airfield TOAirfield, Airfield LDAirfield, Airfield ERAirfield, long TOActualWeight, long LDActualWeight, long ERActualWeight) {
            object[] results = this.Invoke("RunAnalysisAllRunwaysTOLDER", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        ERTail,
                        TOAirfield,
                        LDAirfield,
                        ERAirfield,
                        TOActualWeight,
                        LDActualWeight,
                        ERActualWeight});
            return ((byte[])(results[0]));
        }
        
        public void RunAnalysisAllRunwaysTOLDERAsync(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, PerfTail ERTail, Airfield TOAirfield, Airfield LDAirfield, Airfield ERAirfield, long TOActualWeight, long LDActualWeight, long ERActualWeight) {
            this.RunAnalysisAllRunwaysTOLDERAsync(CustomerProfile, JobNumber, Tail, ERTail, TOAirfield, LDAirfield, ERAirfield, TOActualWeight, LDActualWeight, ERActualWeight, null);
        }
        
        public void RunAnalysisAllRunwaysTOLDERAsync(CustomerProfile CustomerProfile, string JobNumber, PerfTail Tail, PerfTail ERTail, Airfield TOAirfield, Airfield LDAirfield, Airfield ERAirfield, long TOActualWeight, long LDActualWeight, long ERActualWeight, object userState) {
            if ((this.RunAnalysisAllRunwaysTOLDEROperationCompleted == null)) {
                this.RunAnalysisAllRunwaysTOLDEROperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunAnalysisAllRunwaysTOLDEROperationCompleted);
            }
            this.InvokeAsync("RunAnalysisAllRunwaysTOLDER", new object[] {
                        CustomerProfile,
                        JobNumber,
                        Tail,
                        ERTail,
                        TOAirfield,
                        LDAirfield,
                        ERAirfield,
                        TOActualWeight,
                        LDActualWeight,
                        ERActualWeight}, this.RunAnalysisAllRunwaysTOLDEROperationCompleted, userState);
        }
        
        private void OnRunAnalysisAllRunwaysTOLDEROperationCompleted(object arg) {
            if ((this.RunAnalysisAllRunwaysTOLDERCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunAnalysisAllRunwaysTOLDERCompleted(this, new RunAnalysisAllRunwaysTOLDERCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://atlas.apg.aero/MobilePerform/RunMultiAirfieldAnalysis", RequestNamespace="http://atlas.apg.aero/MobilePerform/", ResponseNamespace="http://atlas.apg.aero/MobilePerform/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool RunMultiAirfieldAnalysis(CustomerProfile CustomerProfile, PerfTail Tail, ProposedTrip[] ProposedTripList, string EmailAddress) {
            object[] results = this.Invoke("RunMultiAirfieldAnalysis", new object[] {
                        CustomerProfile,
                        Tail,
                        ProposedTripList,
                        EmailAddress});
            return ((bool)(results[0]));
        }
        
        public void RunMultiAirfieldAnalysisAsync(CustomerProfile CustomerProfile, PerfTail Tail, ProposedTrip[] ProposedTripList, string EmailAddress) {
            this.RunMultiAirfieldAnalysisAsync(CustomerProfile, Tail, ProposedTripList, EmailAddress, null);
        }
        
        public void RunMultiAirfieldAnalysisAsync(CustomerProfile CustomerProfile, PerfTail Tail, ProposedTrip[] ProposedTripList, string EmailAddress, object userState) {
            if ((this.RunMultiAirfieldAnalysisOperationCompleted == null)) {
                this.RunMultiAirfieldAnalysisOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRunMultiAirfieldAnalysisOperationCompleted);
            }
            this.InvokeAsync("RunMultiAirfieldAnalysis", new object[] {
                        CustomerProfile,
                        Tail,
                        ProposedTripList,
                        EmailAddress}, this.RunMultiAirfieldAnalysisOperationCompleted, userState);
        }
        
        private void OnRunMultiAirfieldAnalysisOperationCompleted(object arg) {
            if ((this.RunMultiAirfieldAnalysisCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RunMultiAirfieldAnalysisCompleted(this, new RunMultiAirfieldAnalysisCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
        
        private bool IsLocalFileSystemWebService(string url) {
            if (((url == null) 
                        || (url == string.Empty))) {
                return false;
            }
            System.Uri wsUri = new System.Uri(url);
            if (((wsUri.Port >= 1024) 
                        && (string.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) == 0))) {
                return true;
            }
            return false;
        }
    }
}
