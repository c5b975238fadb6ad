// The SharePoint web service proxies (Lists, Sites, Views, Copy, Authentication) that the code's
// "Add Web Reference" generated and that the first commit lacks: SOAP 1.1 document/literal clients written
// from the calls the connection makes. They send real SOAP requests to the .asmx address set in Url.
namespace GarbeNix.TaskFactory.ConnectionManagers.ServiceClients
{
    using System;
    using System.Net;
    using System.Web.Services.Protocols;

    /// <summary>
    /// Base of the SharePoint proxies: sends the sign-in cookie of SharePoint Online. UseClaimsHeader is only
    /// kept here: the claims header itself is added by the SharePoint 14 clients, whose header texts the code
    /// hides.
    /// </summary>
    public abstract class SharePointSoapClient : SoapHttpClientProtocol
    {
        public const string SoapNamespace = "http://schemas.microsoft.com/sharepoint/soap/";

        public string Cookie { get; set; }

        public bool UseClaimsHeader { get; set; }

        protected override WebRequest GetWebRequest(Uri uri)
        {
            WebRequest webRequest = base.GetWebRequest(uri);
            if (!string.IsNullOrEmpty(Cookie))
            {
                webRequest.Headers.Add("Cookie", Cookie);
            }
            return webRequest;
        }
    }
}

namespace GarbeNix.TaskFactory.ConnectionManagers.WebService
{
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml;
    using GarbeNix.TaskFactory.ConnectionManagers.ServiceClients;

    /// <summary>
    /// The client of the SharePoint Lists web service (_vti_bin/Lists.asmx).
    /// </summary>
    [WebServiceBinding(Name = "ListsSoap", Namespace = SharePointSoapClient.SoapNamespace)]
    public class Lists : SharePointSoapClient
    {
        [SoapDocumentMethod(SoapNamespace + "GetListCollection", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetListCollection()
        {
            return (XmlNode)Invoke("GetListCollection", new object[0])[0];
        }

        [SoapDocumentMethod(SoapNamespace + "GetList", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetList(string listName)
        {
            return (XmlNode)Invoke("GetList", new object[] { listName })[0];
        }

        [SoapDocumentMethod(SoapNamespace + "GetListAndView", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetListAndView(string listName, string viewName)
        {
            return (XmlNode)Invoke("GetListAndView", new object[] { listName, viewName })[0];
        }

        [SoapDocumentMethod(SoapNamespace + "GetListItems", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetListItems(string listName, string viewName, XmlNode query, XmlNode viewFields, string rowLimit, XmlNode queryOptions, string webID)
        {
            return (XmlNode)Invoke("GetListItems", new object[] { listName, viewName, query, viewFields, rowLimit, queryOptions, webID })[0];
        }

        [SoapDocumentMethod(SoapNamespace + "UpdateListItems", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode UpdateListItems(string listName, XmlNode updates)
        {
            return (XmlNode)Invoke("UpdateListItems", new object[] { listName, updates })[0];
        }

        [SoapDocumentMethod(SoapNamespace + "CheckOutFile", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool CheckOutFile(string pageUrl, string checkoutToLocal, string lastmodified)
        {
            return (bool)Invoke("CheckOutFile", new object[] { pageUrl, checkoutToLocal, lastmodified })[0];
        }

        [SoapDocumentMethod(SoapNamespace + "CheckInFile", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool CheckInFile(string pageUrl, string comment, string CheckinType)
        {
            return (bool)Invoke("CheckInFile", new object[] { pageUrl, comment, CheckinType })[0];
        }
    }

    /// <summary>
    /// The client of the views the connection reads per list (_vti_bin/Sites.asmx address).
    /// </summary>
    [WebServiceBinding(Name = "SitesSoap", Namespace = SharePointSoapClient.SoapNamespace)]
    public class Sites : SharePointSoapClient
    {
        [SoapDocumentMethod(SoapNamespace + "GetViewCollection", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetListViews(string listName)
        {
            return (XmlNode)Invoke("GetViewCollection", new object[] { listName })[0];
        }
    }
}

namespace GarbeNix.TaskFactory.ConnectionManagers.ListsService
{
    /// <summary>
    /// The Lists client the SharePoint 14 clients derive from.
    /// </summary>
    public class Lists : GarbeNix.TaskFactory.ConnectionManagers.WebService.Lists
    {
    }
}

namespace GarbeNix.TaskFactory.ConnectionManagers.ViewsService
{
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml;
    using GarbeNix.TaskFactory.ConnectionManagers.ServiceClients;

    /// <summary>
    /// The client of the SharePoint Views web service (_vti_bin/Views.asmx).
    /// </summary>
    [WebServiceBinding(Name = "ViewsSoap", Namespace = SharePointSoapClient.SoapNamespace)]
    public class Views : SharePointSoapClient
    {
        [SoapDocumentMethod(SoapNamespace + "GetViewCollection", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public XmlNode GetViewCollection(string listName)
        {
            return (XmlNode)Invoke("GetViewCollection", new object[] { listName })[0];
        }
    }
}

namespace GarbeNix.TaskFactory.ConnectionManagers.CopyService
{
    using System;
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using GarbeNix.TaskFactory.ConnectionManagers.ServiceClients;

    /// <summary>
    /// The client of the SharePoint Copy web service (_vti_bin/copy.asmx).
    /// </summary>
    [WebServiceBinding(Name = "CopySoap", Namespace = SharePointSoapClient.SoapNamespace)]
    public class Copy : SharePointSoapClient
    {
        [SoapDocumentMethod(SoapNamespace + "GetItem", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("GetItemResult")]
        public uint GetItem(string Url, out FieldInformation[] Fields, [XmlElement(DataType = "base64Binary")] out byte[] Stream)
        {
            object[] results = Invoke("GetItem", new object[] { Url });
            Fields = (FieldInformation[])results[1];
            Stream = (byte[])results[2];
            return (uint)results[0];
        }

        [SoapDocumentMethod(SoapNamespace + "CopyIntoItems", RequestNamespace = SoapNamespace, ResponseNamespace = SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("CopyIntoItemsResult")]
        public uint CopyIntoItems(string SourceUrl, string[] DestinationUrls, FieldInformation[] Fields, [XmlElement(DataType = "base64Binary")] byte[] Stream, out CopyResult[] Results)
        {
            object[] results = Invoke("CopyIntoItems", new object[] { SourceUrl, DestinationUrls, Fields, Stream });
            Results = (CopyResult[])results[1];
            return (uint)results[0];
        }
    }

    /// <summary>
    /// A field value of a copied item.
    /// </summary>
    [Serializable, XmlType(Namespace = SharePointSoapClient.SoapNamespace)]
    public class FieldInformation
    {
        [XmlAttribute]
        public FieldType Type { get; set; }

        [XmlAttribute]
        public string DisplayName { get; set; }

        [XmlAttribute]
        public string InternalName { get; set; }

        [XmlAttribute]
        public Guid Id { get; set; }

        [XmlAttribute]
        public string Value { get; set; }
    }

    /// <summary>
    /// The outcome of copying to one destination.
    /// </summary>
    [Serializable, XmlType(Namespace = SharePointSoapClient.SoapNamespace)]
    public class CopyResult
    {
        [XmlAttribute]
        public CopyErrorCode ErrorCode { get; set; }

        [XmlAttribute]
        public string ErrorMessage { get; set; }

        [XmlAttribute]
        public string DestinationUrl { get; set; }
    }
}

namespace GarbeNix.TaskFactory.ConnectionManagers.AuthenticationService
{
    using System;
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using GarbeNix.TaskFactory.ConnectionManagers.ServiceClients;

    /// <summary>
    /// The client of the SharePoint Authentication web service (_vti_bin/Authentication.asmx).
    /// </summary>
    [WebServiceBinding(Name = "AuthenticationSoap", Namespace = SharePointSoapClient.SoapNamespace)]
    public class Authentication : SoapHttpClientProtocol
    {
        [SoapDocumentMethod(SharePointSoapClient.SoapNamespace + "Login", RequestNamespace = SharePointSoapClient.SoapNamespace, ResponseNamespace = SharePointSoapClient.SoapNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public LoginResult Login(string username, string password)
        {
            return (LoginResult)Invoke("Login", new object[] { username, password })[0];
        }
    }

    /// <summary>
    /// The answer of Login.
    /// </summary>
    [Serializable, XmlType(Namespace = SharePointSoapClient.SoapNamespace)]
    public class LoginResult
    {
        public string CookieName { get; set; }

        public LoginErrorCode ErrorCode { get; set; }

        public int TimeoutSeconds { get; set; }
    }
}
