namespace GarbeNix.UI.FeatureUsageReportingService 
{
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="FeatureUsageSoap", Namespace="http://service.example/Workbench/")]
    public class FeatureUsage : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback SubmitUsageReportOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;

        private SubmitUsageReportCompletedEventHandler SubmitUsageReportCompletedCustomEventHandler;

        /// <remarks/>
        public FeatureUsage() {
            this.Url = global::GarbeNix.UI.Properties.Settings.Default.GarbeNix_UI_FeatureUsageReportingService_FeatureUsage;
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        /// <remarks/>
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
        
        
        /// <remarks/>
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        /// <remarks/>
        public event SubmitUsageReportCompletedEventHandler SubmitUsageReportCompleted {
            add {
                SubmitUsageReportCompletedEventHandler newRef;
                SubmitUsageReportCompletedEventHandler oldRef = this.SubmitUsageReportCompletedCustomEventHandler;
                do {
                    SubmitUsageReportCompletedEventHandler tmp = oldRef;
                    newRef = (SubmitUsageReportCompletedEventHandler)Delegate.Combine(tmp, value);
                    oldRef = System.Threading.Interlocked.CompareExchange(ref this.SubmitUsageReportCompletedCustomEventHandler, newRef, tmp);
                } while ((object)oldRef != (object)newRef && (object)oldRef != (object)this.SubmitUsageReportCompletedCustomEventHandler ? true : (object)oldRef != (object)oldRef);
            }
            remove {
                SubmitUsageReportCompletedEventHandler newRef;
                SubmitUsageReportCompletedEventHandler tmp;
                SubmitUsageReportCompletedEventHandler oldRef = this.SubmitUsageReportCompletedCustomEventHandler;
                do {
                    tmp = oldRef;
                    newRef = (SubmitUsageReportCompletedEventHandler)Delegate.Remove(tmp, value);
                    oldRef = System.Threading.Interlocked.CompareExchange(ref this.SubmitUsageReportCompletedCustomEventHandler, newRef, tmp);
                } while ((object)oldRef != (object)tmp);
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://service.example/Workbench/SubmitUsageReport", RequestNamespace="http://service.example/Workbench/", ResponseNamespace="http://service.example/Workbench/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool SubmitUsageReport(System.Xml.XmlElement ReportElement) {
            object[] results = this.Invoke("SubmitUsageReport", new object[] {
                        ReportElement});
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public void SubmitUsageReportAsync(System.Xml.XmlElement ReportElement) {
            this.SubmitUsageReportAsync(ReportElement, null);
        }
        
        /// <remarks/>
        public void SubmitUsageReportAsync(System.Xml.XmlElement ReportElement, object userState) {
            if ((this.SubmitUsageReportOperationCompleted == null)) {
                this.SubmitUsageReportOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSubmitUsageReportOperationCompleted);
            }
            this.InvokeAsync("SubmitUsageReport", new object[] {
                        ReportElement}, this.SubmitUsageReportOperationCompleted, userState);
        }
        
        private void OnSubmitUsageReportOperationCompleted(object arg) {
            if ((this.SubmitUsageReportCompletedCustomEventHandler != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SubmitUsageReportCompletedCustomEventHandler(this, new SubmitUsageReportCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")]
    public delegate void SubmitUsageReportCompletedEventHandler(object sender, SubmitUsageReportCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class SubmitUsageReportCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal SubmitUsageReportCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
}
