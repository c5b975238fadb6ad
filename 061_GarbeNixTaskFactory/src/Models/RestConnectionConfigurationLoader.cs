/*
 * Builds a REST connection configuration object from an XML file. LoadConfiguration is the one
 * public entry point. It loads the document and finds the connection-manager element through the
 * path a subclass supplies. The subclass builds the concrete configuration from that element, and
 * the loader then fills in the shared connection parameters, the headers and the list of
 * endpoints. Each EndPoint element is turned into an endpoint with its parameters, paging, output
 * columns, post body, XML namespaces, headers and authentication results. Missing optional
 * attributes fall back to defaults, but a missing endpoint Name or Url, or a missing Name on an
 * endpoint parameter or output column, stops the load with an exception.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.Common.Rest;
using System.Linq;
using System.Xml.Linq;
using System.Xml.XPath;


namespace GarbeNix.TaskFactory.Models
{
    public abstract class RestConnectionConfigurationLoader
    {

        /// <summary>
        /// Subclasses create the concrete configuration here. LoadConfiguration passes the element
        /// found at ConnectionManagerElementPath, which is null when that path matches nothing in
        /// the document.
        /// </summary>
        protected abstract RestConnectionConfiguration GetConnectionConfiguration(XElement doc);
        /// <summary>
        /// The path is evaluated against the whole XDocument, so a path starting with ./ is
        /// resolved from the document node and its first step names the root element.
        /// </summary>
        protected abstract string ConnectionManagerElementPath { get; }
        public RestConnectionConfiguration LoadConfiguration(string filePath)
        {
            // XDocument.Load reads the whole file; a missing file or malformed XML throws before
            // any parsing starts.
            var doc = XDocument.Load(filePath);
            
            var connectionManager = doc.XPathSelectElement(ConnectionManagerElementPath);

            var connection = GetConnectionConfiguration(connectionManager);
            
            // Parameters and Headers are assigned after the subclass returns, so any values it set
            // on these properties are replaced by the lists read from the Parameters/Parameter and
            // Headers/Header children of the connection-manager element.
            connection.Parameters = GetParameters(connectionManager);
            connection.Headers = GetHeaders(connectionManager, "./Headers/Header");
            
            // Endpoints are read from the whole document, not from the connection-manager element,
            // so they sit under Configuration/EndPoints whatever the connection type.
            connection.EndPoints = LoadEndPoints(doc);

            return connection;
        }

        

        /// <summary>
        /// The caller supplies a path relative to element. Each matched node becomes one header, a
        /// missing Name or Value attribute becomes an empty string instead of null, and no matches
        /// give an empty list.
        /// </summary>
        protected  static List<RestApiHeader> GetHeaders(XElement element, string xpath)
        {


            return element.XPathSelectElements(xpath).Select(ns => new {ns, nameAtt = ns.Attribute("Name")})
                .Select(
                    a =>
                        new {a, valueAtt = a.ns.Attribute("Value")}).Select(a => new RestApiHeader()
                        {
                            Name = a.a.nameAtt?.Value ?? string.Empty,
                            Value = a.valueAtt?.Value ?? string.Empty
                        }).ToList();
        }

        /// <summary>
        /// Reads connection-level parameters. Unlike the endpoint overload, a missing Name is
        /// tolerated and becomes an empty string. Type defaults to System.String, and Description
        /// and Key default to empty.
        /// </summary>
        protected static List<RestApiEndPointParameter> GetParameters(XElement element)
        {
            var parameters = element.XPathSelectElements("./Parameters/Parameter");

            var list = new List<RestApiEndPointParameter>();
            foreach (var e in parameters)
            {
                var typeAttribute = e.Attribute("Type");

                var type = "System.String";
                if (typeAttribute != null)
                {
                    type = typeAttribute.Value;
                }

                var attName = e.Attribute("Name");

                var name = string.Empty;
                if (attName != null)
                {
                    name = attName.Value;                    
                }

                var descriptionAttribute = e.Attribute("Description");

                var descr = string.Empty;

                if (descriptionAttribute != null)
                {
                    descr = descriptionAttribute.Value;                    
                }

                var keyAttribute = e.Attribute("Key");

                var key = string.Empty;

                if (keyAttribute!=null)
                {
                    key = keyAttribute.Value;
                }

                var required = false;

                var req = e.Attribute("Required");

                if (req != null )
                {
                    // Convert.ToBoolean on a string accepts only true or false, in any letter case
                    // and with surrounding whitespace. A value such as 1 or yes throws
                    // FormatException and aborts the whole load.
                    required = Convert.ToBoolean(req.Value);
                }

                var p = new RestApiEndPointParameter(name,type,descr,required, key);
                list.Add(p);
            }


            return list;
        }


        /// <summary>
        /// Virtual so subclasses can change how endpoints are parsed. Each EndPoint gives one
        /// RestApiEndPoint, in document order. An endpoint with no child sections still gets empty
        /// lists, a null Paging and an empty PostBody.
        /// </summary>
        protected virtual List<IRestApiEndPoint> LoadEndPoints(XDocument root)
        {



            // No EndPoint elements under the Configuration root gives an empty list, not an error.
            var endPoints = root.XPathSelectElements("./Configuration/EndPoints/EndPoint");
            var list = new List<IRestApiEndPoint>();


            foreach (var point in endPoints)
            {
                var name = point.Attribute("Name");

                var url = point.Attribute("Url");
                var pathAttribute = point.Attribute("RootJsonPath");
                var apiUrl = point.Attribute("ApiUrl");
                var returnType = point.Attribute("ReturnType");
                var method = point.Attribute("HttpMethod");
                
                // Name and Url are the only required endpoint attributes. If either is missing a
                // plain Exception is thrown, and Name is checked first.
                if (name == null)
                {
                    throw new Exception("The name parameter for an endpoint is missing from the configuration. All endpoints must have a name.");
                }

                if (url == null)
                {
                    throw new Exception(String.Format("The url parameter for an endpoint is missing from the configuration. All endpoints must have a url."));
                }
                var rootPath = string.Empty;

                if (pathAttribute != null)
                {
                    rootPath = pathAttribute.Value;
                }
                var apiRelativeUrl = string.Empty;
				
				if (apiUrl != null)
				{
					apiRelativeUrl = apiUrl.Value;
				}

                
			
               var rType = ApiReturnFormat.Json;
               var httpMethod = WebRequestMethod.Get;

                if (returnType != null)
                {
                    // Enum.Parse here is case-sensitive, so the attribute must match a member name
                    // exactly or be a number. An unknown name throws ArgumentException.
                    rType = (ApiReturnFormat)Enum.Parse(typeof(ApiReturnFormat), returnType.Value);
                }

                if (method != null)
                {
                    httpMethod = (WebRequestMethod)Enum.Parse(typeof(WebRequestMethod), method.Value);
                }

                // This uses the endpoint-level GetParameters overload, so parameters here must
                // have a Name; the endpoint name is passed only for its error message.
                var endPoint = new RestApiEndPoint(name.Value, url.Value, rootPath, apiRelativeUrl)
                {
                    ReturnType = rType,
                    HttpMethod = httpMethod,
                    Parameters = GetParameters(point,name.Value),
                    Paging = GetPaging(point),
                    OutputColumns = GetOutputColumns(point,name.Value),
                    PostBody = GetPostBody(point),
                    XmlNamespaces = GetXmlNamespaces(point),
                    Headers = GetHeaders(point),
                    AuthenticationResults = GetAuthenticationResults(point)
                    
                };

                list.Add(endPoint);
            }



            return list;
        }

        /// <summary>
        /// Returns null rather than an empty object when the endpoint has no Paging child. Its
        /// string attributes stay null, not empty, when absent.
        /// </summary>
        private static RestApiPaging GetPaging(XElement endPoint)
        {
            var pagingElement = endPoint.XPathSelectElement("./Paging");

            if (pagingElement == null) return null;

            var pagingToken = pagingElement.Attribute("PagingToken");
            var isFinishedValue = pagingElement.Attribute("IsFinishedPagingValue");
            var pagingQueryStringValue = pagingElement.Attribute("PagingQueryStringValue");
            var isPagingTokenUrl = pagingElement.Attribute("IsPagingTokenUrl");
            
            // IsPagingTokenUrl is false when absent; otherwise it goes through Convert.ToBoolean,
            // which throws on anything but true or false.
            return new RestApiPaging()
            {
                PagingToken = pagingToken?.Value,
                PagingQueryStringValue = pagingQueryStringValue?.Value,
                IsFinishedPagingValue = isFinishedValue?.Value,
                IsPagingTokenUrl = isPagingTokenUrl != null && Convert.ToBoolean(isPagingTokenUrl.Value)
            };
            
        }

        /// <summary>
        /// Gives one RestApiXmlNamespace per XmlNamespaces/Namespace child; a missing Prefix or Uri
        /// becomes an empty string.
        /// </summary>
        private List<RestApiXmlNamespace> GetXmlNamespaces(XElement endPoint)
        {

            return endPoint.XPathSelectElements("./XmlNamespaces/Namespace").Select(ns => new {ns, prefixAtt = ns.Attribute("Prefix")})
                .Select(a => new {a, uriAtt = a.ns.Attribute("Uri")}).Select(a => new RestApiXmlNamespace()
                {
                    Prefix = a.a.prefixAtt?.Value ?? string.Empty,
                    Uri = a.uriAtt?.Value ?? string.Empty
                }).ToList();

        }

        /// <summary>
        /// Same pattern over AuthenticationResults/Result children; a missing Name or Value becomes
        /// an empty string.
        /// </summary>
        private List<RestApiAuthenticationResult> GetAuthenticationResults(XElement endPoint)
        {

            return endPoint.XPathSelectElements("./AuthenticationResults/Result").Select(ns => new {ns, nameAtt = ns.Attribute("Name")})
                .Select(a => new {a, valueAtt = a.ns.Attribute("Value")}).Select(a => new RestApiAuthenticationResult()
                {
                    Name = a.a.nameAtt?.Value ?? string.Empty,
                    Value = a.valueAtt?.Value ?? string.Empty
                }).ToList();
        }


        /// <summary>
        /// Endpoint-level headers: it reads the same path and gives the same result as the static
        /// GetHeaders called with ./Headers/Header.
        /// </summary>
        private List<RestApiHeader> GetHeaders(XElement endPoint)
        {

            return endPoint.XPathSelectElements("./Headers/Header").Select(ns => new {ns, nameAtt = ns.Attribute("Name")})
                .Select(
                    a =>
                        new {a, valueAtt = a.ns.Attribute("Value")}).Select(a => new RestApiHeader()
                        {
                            Name = a.a.nameAtt?.Value ?? string.Empty,
                            Value = a.valueAtt?.Value ?? string.Empty
                        }).ToList();
        }

        /// <summary>
        /// XElement.Value joins all text inside PostBody, including text in nested elements. An
        /// absent PostBody gives an empty string.
        /// </summary>
        private static string GetPostBody(XElement endPoint)
        {
            var postBody = endPoint.XPathSelectElement("./PostBody");

            return postBody?.Value ?? string.Empty;
        }



        /// <summary>
        /// Virtual so subclasses can change how columns are parsed. Each OutputColumn child gives
        /// one column, in document order. currentElementName is used only in the error message for
        /// a missing Name.
        /// </summary>
        protected virtual List<OutputColumn> GetOutputColumns(XElement endPoint,string currentElementName)
        {
            var outputColumns = endPoint.XPathSelectElements("./OutputColumns/OutputColumn");
            var list = new List<OutputColumn>();

            foreach (var element in outputColumns)
            {
                var typeAttribute = element.Attribute("DataType");

                var dataType = DataType.DT_WSTR;

                if (typeAttribute != null)
                {
                    // DataType is given as an integer and cast straight to the enum, so any
                    // integer is accepted without a range check. A non-numeric value throws
                    // FormatException, and an absent attribute leaves DT_WSTR.
                    dataType = (DataType) Convert.ToInt32(typeAttribute.Value);
                }


                var nameAttribute = element.Attribute("Name");

                if (nameAttribute == null)
                {
                    throw new XmlException(string.Format(CultureInfo.InvariantCulture, "Could not load configuration file. There is an output column attribute with a missing name element in the '{0}' section.", currentElementName));
                }

                var name = nameAttribute.Value;

                var lengthAttribute = element.Attribute("Length");

                // Length, Precision, Scale and CodePage each default to 0 when absent. A present
                // value must parse as Int32: Length="50" gives 50, while Length="50.0" throws
                // FormatException.
                var length = lengthAttribute == null ? 0 : Convert.ToInt32(lengthAttribute.Value);


                var precisionAttribute = element.Attribute("Precision");

                var precision = precisionAttribute == null ? 0 : Convert.ToInt32(precisionAttribute.Value);


                var scaleAttribute = element.Attribute("Scale");

                var scale = scaleAttribute == null ? 0 : Convert.ToInt32(scaleAttribute.Value);

                var codePageAttribute = element.Attribute("CodePage");

                var codePage = codePageAttribute == null ? 0 : Convert.ToInt32(codePageAttribute.Value);

                var tokenPathAttribute = element.Attribute("TokenPath");
                var tokenPath = tokenPathAttribute == null ? string.Empty : Convert.ToString(tokenPathAttribute.Value);




                // TokenPath is stored in ColumnMetadata, and LineageID starts at 0 for every
                // column loaded from configuration.
                var column = new OutputColumn()
                {
                    Name = name,
                    CodePage = codePage,
                    ColumnMetadata = tokenPath,
                    DataType = dataType,
                    Length = length,
                    Precision = precision,
                    Scale = scale,
                    LineageID = 0,

                };


                list.Add(column);

            }


            return list;
        }

        /// <summary>
        /// Uses the same defaults as the static connection-level reader (Type System.String, empty
        /// Description and Key, Required false). Here, however, a missing Name throws XmlException
        /// naming the endpoint.
        /// </summary>
        protected virtual List<RestApiEndPointParameter> GetParameters(XElement endPoint,string currentElementName)
        {
            var parameters = endPoint.XPathSelectElements("./Parameters/Parameter");

            

            var list = new List<RestApiEndPointParameter>();
            foreach (var e in parameters)
            {
                var typeAttribute = e.Attribute("Type");

                var type = typeAttribute?.Value ?? "System.String";


                var nameAttribute = e.Attribute("Name");
                if (nameAttribute == null )
                {
                throw new XmlException(string.Format(CultureInfo.InvariantCulture, "Could not load configuration file. There is an attribute with a missing name element in the '{0}'.", currentElementName));
                }
                var name = nameAttribute.Value;

                var descriptionAttr = e.Attribute("Description");
                var descr = descriptionAttr?.Value ?? string.Empty;

                var keyAttribute = e.Attribute("Key");
                var key = keyAttribute?.Value ?? string.Empty;



                var req = e.Attribute("Required");

                var required = req != null && Convert.ToBoolean(req.Value);


                var p = new RestApiEndPointParameter(name, type, descr, required, key);
                list.Add(p);
            }


            return list;
        }

    }


    public static class RestConnectionConfigurationLoaderFactory
    {
        /// <summary>
        /// Every call returns a new RestOAuth2ConnectionConfigurationLoader, whatever
        /// connectionType is passed.
        /// </summary>
        public static RestConnectionConfigurationLoader GetLoader(RestConnectionType connectionType)
        {
            return new RestOAuth2ConnectionConfigurationLoader();

        }

        
    }
}
