namespace GarbeNix.UI.ErrorReportingService {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class ErrorMessage {
        
        private string productField;
        
        private System.DateTime timeLoggedField;
        
        private string emailField;
        
        private string errorReportField;
        
        private string licenseInfoField;
        
        private bool isTrialField;
        
        private string editionField;
        
        private string registeredToField;
        
        private string serialNumberField;
        
        private string diagnosticInfoField;
        
        private string applicationVersionField;
        
        private string errorTypeField;
        
        private string errorMessage1Field;
        
        private string errorStackTraceField;
        
        private string currentDirectoryField;
        
        private string workingSetField;
        
        private string oSVersionField;
        
        private string ipField;
        
        private string errorCodeField;
        
        private string feedBackField;
        
        private string loadedAssembliesField;
        
        private string oSBitnessField;
        
        private string totalPhysicalMemField;
        
        private string totalFreePhysicalMemField;
        
        private string oSVersionNumberField;
        
        /// <remarks/>
        public string Product {
            get {
                return this.productField;
            }
            set {
                this.productField = value;
            }
        }
        
        /// <remarks/>
        public System.DateTime TimeLogged {
            get {
                return this.timeLoggedField;
            }
            set {
                this.timeLoggedField = value;
            }
        }
        
        /// <remarks/>
        public string Email {
            get {
                return this.emailField;
            }
            set {
                this.emailField = value;
            }
        }
        
        /// <remarks/>
        public string ErrorReport {
            get {
                return this.errorReportField;
            }
            set {
                this.errorReportField = value;
            }
        }
        
        /// <remarks/>
        public string LicenseInfo {
            get {
                return this.licenseInfoField;
            }
            set {
                this.licenseInfoField = value;
            }
        }
        
        /// <remarks/>
        public bool IsTrial {
            get {
                return this.isTrialField;
            }
            set {
                this.isTrialField = value;
            }
        }
        
        /// <remarks/>
        public string Edition {
            get {
                return this.editionField;
            }
            set {
                this.editionField = value;
            }
        }
        
        /// <remarks/>
        public string RegisteredTo {
            get {
                return this.registeredToField;
            }
            set {
                this.registeredToField = value;
            }
        }
        
        /// <remarks/>
        public string SerialNumber {
            get {
                return this.serialNumberField;
            }
            set {
                this.serialNumberField = value;
            }
        }
        
        /// <remarks/>
        public string DiagnosticInfo {
            get {
                return this.diagnosticInfoField;
            }
            set {
                this.diagnosticInfoField = value;
            }
        }
        
        /// <remarks/>
        public string ApplicationVersion {
            get {
                return this.applicationVersionField;
            }
            set {
                this.applicationVersionField = value;
            }
        }
        
        /// <remarks/>
        public string ErrorType {
            get {
                return this.errorTypeField;
            }
            set {
                this.errorTypeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("ErrorMessage")]
        public string ErrorMessage1 {
            get {
                return this.errorMessage1Field;
            }
            set {
                this.errorMessage1Field = value;
            }
        }
        
        /// <remarks/>
        public string ErrorStackTrace {
            get {
                return this.errorStackTraceField;
            }
            set {
                this.errorStackTraceField = value;
            }
        }
        
        /// <remarks/>
        public string CurrentDirectory {
            get {
                return this.currentDirectoryField;
            }
            set {
                this.currentDirectoryField = value;
            }
        }
        
        /// <remarks/>
        public string WorkingSet {
            get {
                return this.workingSetField;
            }
            set {
                this.workingSetField = value;
            }
        }
        
        /// <remarks/>
        public string OSVersion {
            get {
                return this.oSVersionField;
            }
            set {
                this.oSVersionField = value;
            }
        }
        
        /// <remarks/>
        public string IP {
            get {
                return this.ipField;
            }
            set {
                this.ipField = value;
            }
        }
        
        /// <remarks/>
        public string ErrorCode {
            get {
                return this.errorCodeField;
            }
            set {
                this.errorCodeField = value;
            }
        }
        
        /// <remarks/>
        public string FeedBack {
            get {
                return this.feedBackField;
            }
            set {
                this.feedBackField = value;
            }
        }
        
        /// <remarks/>
        public string LoadedAssemblies {
            get {
                return this.loadedAssembliesField;
            }
            set {
                this.loadedAssembliesField = value;
            }
        }
        
        /// <remarks/>
        public string OSBitness {
            get {
                return this.oSBitnessField;
            }
            set {
                this.oSBitnessField = value;
            }
        }
        
        /// <remarks/>
        public string TotalPhysicalMem {
            get {
                return this.totalPhysicalMemField;
            }
            set {
                this.totalPhysicalMemField = value;
            }
        }
        
        /// <remarks/>
        public string TotalFreePhysicalMem {
            get {
                return this.totalFreePhysicalMemField;
            }
            set {
                this.totalFreePhysicalMemField = value;
            }
        }
        
        /// <remarks/>
        public string OSVersionNumber {
            get {
                return this.oSVersionNumberField;
            }
            set {
                this.oSVersionNumberField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class Search {
        
        private string productField;
        
        private string errorNameField;
        
        private string errorMessageField;
        
        /// <remarks/>
        public string Product {
            get {
                return this.productField;
            }
            set {
                this.productField = value;
            }
        }
        
        /// <remarks/>
        public string ErrorName {
            get {
                return this.errorNameField;
            }
            set {
                this.errorNameField = value;
            }
        }
        
        /// <remarks/>
        public string ErrorMessage {
            get {
                return this.errorMessageField;
            }
            set {
                this.errorMessageField = value;
            }
        }
    }
}
