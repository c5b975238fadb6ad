namespace GarbeNix.UI.ErrorReportingService {
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    using System.Data;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ErrorReportSoap", Namespace="http://tempuri.org/")]
    public class ErrorReport : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback SubmitErrorOperationCompleted;
        
        private System.Threading.SendOrPostCallback SearchResolutionsOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;

        private SubmitErrorCompletedEventHandler SubmitErrorCompletedCustomEventHandler;
        private SearchResolutionsCompletedEventHandler SearchResolutionsCompletedCustomEventHandler;

        /// <remarks/>
        public ErrorReport() {
            this.Url = global::GarbeNix.UI.Properties.Settings.Default.GarbeNix_UI_ErrorReportingService_ErrorReport;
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
        public event SubmitErrorCompletedEventHandler SubmitErrorCompleted {
            add {
                SubmitErrorCompletedEventHandler newRef;
                SubmitErrorCompletedEventHandler tmp;
                SubmitErrorCompletedEventHandler oldRef = this.SubmitErrorCompletedCustomEventHandler;
                do {
                    tmp = oldRef;
                    newRef = (SubmitErrorCompletedEventHandler)Delegate.Combine(tmp, value);
                    oldRef = System.Threading.Interlocked.CompareExchange(ref this.SubmitErrorCompletedCustomEventHandler, newRef, tmp);
                } while ((object)oldRef != (object)tmp);
            }
            remove {
                SubmitErrorCompletedEventHandler newRef;
                SubmitErrorCompletedEventHandler tmp;
                SubmitErrorCompletedEventHandler oldRef = this.SubmitErrorCompletedCustomEventHandler;
                do {
                    tmp = oldRef;
                    newRef = (SubmitErrorCompletedEventHandler)Delegate.Remove(tmp, value);
                    oldRef = System.Threading.Interlocked.CompareExchange(ref this.SubmitErrorCompletedCustomEventHandler, newRef, tmp);
                } while ((object)oldRef != (object)tmp);
            }
        }
        
        /// <remarks/>
        public event SearchResolutionsCompletedEventHandler SearchResolutionsCompleted {
            add {
                SearchResolutionsCompletedEventHandler newRef;
                SearchResolutionsCompletedEventHandler tmp;
                SearchResolutionsCompletedEventHandler oldRef = this.SearchResolutionsCompletedCustomEventHandler;
                do {
                    tmp = oldRef;
                    newRef = (SearchResolutionsCompletedEventHandler)Delegate.Combine(tmp, value);
                    oldRef = System.Threading.Interlocked.CompareExchange(ref this.SearchResolutionsCompletedCustomEventHandler, newRef, tmp);
                } while ((object)oldRef != (object)tmp);
            }
            remove {
                SearchResolutionsCompletedEventHandler newRef;
                SearchResolutionsCompletedEventHandler tmp;
                SearchResolutionsCompletedEventHandler oldRef = this.SearchResolutionsCompletedCustomEventHandler;
                do {
                    tmp = oldRef;
                    newRef = (SearchResolutionsCompletedEventHandler)Delegate.Remove(tmp, value);
                    oldRef = System.Threading.Interlocked.CompareExchange(ref this.SearchResolutionsCompletedCustomEventHandler, newRef, tmp);
                } while ((object)oldRef != (object)tmp);
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SubmitError", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string SubmitError(GarbeNix.UI.ErrorReportingService.ErrorMessage ErrorMes) {
            object[] results = this.Invoke("SubmitError", new object[] {
                        ErrorMes});
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void SubmitErrorAsync(GarbeNix.UI.ErrorReportingService.ErrorMessage ErrorMes) {
            this.SubmitErrorAsync(ErrorMes, null);
        }
        
        /// <remarks/>
        public void SubmitErrorAsync(GarbeNix.UI.ErrorReportingService.ErrorMessage ErrorMes, object userState) {
            if ((this.SubmitErrorOperationCompleted == null)) {
                this.SubmitErrorOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSubmitErrorOperationCompleted);
            }
            this.InvokeAsync("SubmitError", new object[] {
                        ErrorMes}, this.SubmitErrorOperationCompleted, userState);
        }
        
        private void OnSubmitErrorOperationCompleted(object arg) {
            if ((this.SubmitErrorCompletedCustomEventHandler != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SubmitErrorCompletedCustomEventHandler(this, new SubmitErrorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SearchResolutions", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataTable SearchResolutions(Search SearchMes) {
            object[] results = this.Invoke("SearchResolutions", new object[] {
                        SearchMes});
            return ((System.Data.DataTable)(results[0]));
        }
        
        /// <remarks/>
        public void SearchResolutionsAsync(Search SearchMes) {
            this.SearchResolutionsAsync(SearchMes, null);
        }
        
        /// <remarks/>
        public void SearchResolutionsAsync(Search SearchMes, object userState) {
            if ((this.SearchResolutionsOperationCompleted == null)) {
                this.SearchResolutionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSearchResolutionsOperationCompleted);
            }
            this.InvokeAsync("SearchResolutions", new object[] {
                        SearchMes}, this.SearchResolutionsOperationCompleted, userState);
        }
        
        private void OnSearchResolutionsOperationCompleted(object arg) {
            if ((this.SearchResolutionsCompletedCustomEventHandler != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SearchResolutionsCompletedCustomEventHandler(this, new SearchResolutionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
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
}
