/*
 * Wraps three SOAP service proxies (copy, lists and views) so that each outgoing request can carry
 * a cookie and one extra fixed header. Each client keeps its own Cookie and UseClaimsHeader
 * values, which callers set before calling a service method. The overridden GetWebRequest reads
 * these values each time the base proxy builds a request. The lists and views clients add Checked
 * wrappers that call the generated service method. These wrappers turn a SoapException into a
 * plain Exception whose message is the text of the first detail node, or the SOAP message when
 * there is no detail.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint.Clients
{
    
    
    #pragma warning disable 1591
    
    /// <summary>
    /// Copy service proxy whose requests are extended in GetWebRequest; it adds no wrapper methods
    /// of its own.
    /// </summary>
    internal class SharepointCopyClient : GarbeNix.TaskFactory.ConnectionManagers.CopyService.Copy
    {
        
        /// <summary>
        /// Raw cookie value sent with each request; when it is null or empty, no cookie header is
        /// added.
        /// </summary>
        private string _cookie;

        /// <summary>
        /// When true, each request gets one extra header whose name and value both come from the
        /// string lookup.
        /// </summary>
        private bool _useClaimsHeader;

        public SharepointCopyClient()
        {
            
        }

        public string Cookie
        {
            get
            {
                return this._cookie;
            }
            set
            {
                this._cookie = value;
            }
        }
        
        public bool UseClaimsHeader
        {
            get
            {
                return this._useClaimsHeader;
            }
            set
            {
                this._useClaimsHeader = value;
            }
        }

        /// <summary>
        /// The base proxy calls this for each service call; it takes the request the base class
        /// builds and adds headers before the request is sent. Because Cookie and UseClaimsHeader
        /// are read here on every call, changing them affects the next call without recreating the
        /// client.
        /// </summary>
        protected override System.Net.WebRequest GetWebRequest(System.Uri uri)
        {
            System.Net.WebRequest webRequest = base.GetWebRequest(uri);
            if (!string.IsNullOrEmpty(Cookie))
            {
                webRequest.Headers.Add(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48051), Cookie);
            }

            if (UseClaimsHeader)
            {
                webRequest.Headers.Add(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48064), A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48119));
            }

            return webRequest;
        }
    }
    
    /// <summary>
    /// Lists service proxy with the same header handling as the copy client, plus Checked wrappers
    /// around three list operations.
    /// </summary>
    internal class SharepointListsClient : GarbeNix.TaskFactory.ConnectionManagers.ListsService.Lists
    {
        
        private string _cookie;

        private bool _useClaimsHeader;

        public SharepointListsClient()
        {
            
        }

        public string Cookie
        {
            get
            {
                return this._cookie;
            }
            set
            {
                this._cookie = value;
            }
        }
        
        public bool UseClaimsHeader
        {
            get
            {
                return this._useClaimsHeader;
            }
            set
            {
                this._useClaimsHeader = value;
            }
        }

        /// <summary>
        /// Never returns normally, because every path throws. With no Detail the SOAP message is
        /// used; otherwise the text of the first child under Detail becomes the message, so the
        /// SoapException type and its other detail nodes are not passed on.
        /// </summary>
        private void ThrowSoapException(System.Web.Services.Protocols.SoapException soapException)
        {
            if (soapException.Detail == null)
            {
                throw new System.Exception(soapException.Message);
            }

            throw new System.Exception(soapException.Detail.ChildNodes[0].InnerText);
        }

        /// <summary>
        /// The null start value is returned only when the service call succeeds and itself returns
        /// null, since ThrowSoapException always throws. Exceptions other than SoapException pass
        /// through unchanged.
        /// </summary>
        public System.Xml.XmlNode GetListAndViewChecked(string listName, string viewName)
        {
            System.Xml.XmlNode xmlNode = null;
            try
            {
                xmlNode = GetListAndView(listName, viewName);
            }
            catch (System.Web.Services.Protocols.SoapException soapException)
            {
                ThrowSoapException(soapException);
            }

            return xmlNode;
        }

        /// <summary>
        /// Same pattern as GetListAndViewChecked; all seven arguments go to GetListItems unchanged,
        /// including rowLimit as a string.
        /// </summary>
        public System.Xml.XmlNode GetListItemsChecked(string listName, string viewName, System.Xml.XmlNode query, System.Xml.XmlNode viewFields, string rowLimit, System.Xml.XmlNode queryOptions, string webID)
        {
            System.Xml.XmlNode xmlNode = null;
            try
            {
                xmlNode = GetListItems(listName, viewName, query, viewFields, rowLimit, queryOptions, webID);
            }
            catch (System.Web.Services.Protocols.SoapException soapException)
            {
                ThrowSoapException(soapException);
            }

            return xmlNode;
        }

        /// <summary>
        /// Same header logic as the copy client; the cookie header is skipped when Cookie is null
        /// or empty.
        /// </summary>
        protected override System.Net.WebRequest GetWebRequest(System.Uri uri)
        {
            System.Net.WebRequest webRequest = base.GetWebRequest(uri);
            if (!string.IsNullOrEmpty(Cookie))
            {
                webRequest.Headers.Add(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48051), Cookie);
            }

            if (UseClaimsHeader)
            {
                webRequest.Headers.Add(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48064), A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48119));
            }

            return webRequest;
        }

        /// <summary>
        /// Sends the updates node as it is and returns the service result; only a SoapException is
        /// rewrapped.
        /// </summary>
        public System.Xml.XmlNode UpdateListItemsChecked(string listName, System.Xml.XmlNode updates)
        {
            System.Xml.XmlNode xmlNode = null;
            try
            {
                xmlNode = UpdateListItems(listName, updates);
            }
            catch (System.Web.Services.Protocols.SoapException soapException)
            {
                ThrowSoapException(soapException);
            }

            return xmlNode;
        }
    }
    
    /// <summary>
    /// Views service proxy with the same header handling as the other clients and one Checked
    /// wrapper.
    /// </summary>
    internal class SharepointViewsClient : GarbeNix.TaskFactory.ConnectionManagers.ViewsService.Views
    {
        
        private string _cookie;

        private bool _useClaimsHeader;

        public SharepointViewsClient()
        {
            
        }

        public string Cookie
        {
            get
            {
                return this._cookie;
            }
            set
            {
                this._cookie = value;
            }
        }
        
        public bool UseClaimsHeader
        {
            get
            {
                return this._useClaimsHeader;
            }
            set
            {
                this._useClaimsHeader = value;
            }
        }

        protected override System.Net.WebRequest GetWebRequest(System.Uri uri)
        {
            System.Net.WebRequest webRequest = base.GetWebRequest(uri);
            if (!string.IsNullOrEmpty(Cookie))
            {
                webRequest.Headers.Add(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48051), Cookie);
            }

            if (UseClaimsHeader)
            {
                webRequest.Headers.Add(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48064), A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(48119));
            }

            return webRequest;
        }

        /// <summary>
        /// Returns the view collection node for the named list; SOAP faults are rethrown as plain
        /// exceptions by ThrowSoapException below.
        /// </summary>
        public System.Xml.XmlNode GetViewCollectionChecked(string listName)
        {
            System.Xml.XmlNode xmlNode = null;
            try
            {
                xmlNode = GetViewCollection(listName);
            }
            catch (System.Web.Services.Protocols.SoapException soapException)
            {
                ThrowSoapException(soapException);
            }

            return xmlNode;
        }

        /// <summary>
        /// Separate copy of the lists client's helper, so both clients turn faults into exceptions
        /// the same way.
        /// </summary>
        private void ThrowSoapException(System.Web.Services.Protocols.SoapException soapException)
        {
            if (soapException.Detail == null)
            {
                throw new System.Exception(soapException.Message);
            }

            throw new System.Exception(soapException.Detail.ChildNodes[0].InnerText);
        }
    }
}

#pragma warning restore 1591
