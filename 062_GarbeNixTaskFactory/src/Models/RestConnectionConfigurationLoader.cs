/*
 * Reads an XML configuration file into a RestConnectionConfiguration. The document is loaded and
 * searched for the connection-manager element at a path each subclass supplies. If that element is
 * found, the subclass builds the configuration from it, and its parameter and header lists are
 * then filled from the same element. If it is absent, the subclass's base configuration is used
 * instead. In both cases the endpoints are read from Configuration/EndPoints/EndPoint. Each
 * endpoint gathers its parameters, paging, output columns, post body, XML namespaces, headers and
 * authentication results through the helpers below, two of which subclasses may override.
 */
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;

using GarbeNix.Common;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Subclasses supply the element path and the two ways of building a configuration, and
    /// LoadConfiguration is the entry point that combines them.
    /// </summary>
    public abstract class RestConnectionConfigurationLoader
    {
        /// <summary>
        /// The caller overwrites Parameters, Headers and ConnectionManagerHeaders on the returned
        /// object right afterwards, so any values set here for those three are replaced.
        /// </summary>
        protected abstract RestConnectionConfiguration GetConnectionConfiguration(XElement doc);
        /// <summary>
        /// Used only when ConnectionManagerElementPath matches nothing in the document, and its
        /// result still receives the endpoint list.
        /// </summary>
        protected abstract RestConnectionConfiguration GetBaseConnectionConfiguration();
        /// <summary>
        /// Evaluated against the whole XDocument rather than a given element, and only the first
        /// matching element is used.
        /// </summary>
        protected abstract string ConnectionManagerElementPath { get; }

        public RestConnectionConfiguration LoadConfiguration(string filePath)
        {
            // DTDs in the file are parsed, and because no resolver is set, no external resource
            // they name is fetched.
            var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Parse, XmlResolver = null };
            XDocument doc;
            // The reader is disposed once loading ends, which releases the file while the parsed
            // document stays in memory.
            using (var reader = XmlReader.Create(filePath, settings))
            {
                doc = XDocument.Load(reader);
            }

            var connectionMangerElement = doc.XPathSelectElement(ConnectionManagerElementPath);
            RestConnectionConfiguration myReturn = null;

            if (connectionMangerElement != null)
            {
                myReturn = GetConnectionConfiguration(connectionMangerElement);
                myReturn.Parameters = GetParameters(connectionMangerElement);
                // Both header lists are read the same way, differing only in the child path, so
                // they come from sibling containers under the connection-manager element.
                myReturn.Headers = GetHeaders(connectionMangerElement, "./Headers/Header");
                myReturn.ConnectionManagerHeaders = GetHeaders(connectionMangerElement, "./ConnectionManagerHeaders/Header");
            }
            else
            {
                myReturn = GetBaseConnectionConfiguration();
            }

            // Endpoints are read from the document root whichever branch ran, and they replace any
            // list the subclass set.
            myReturn.EndPoints = LoadEndPoints(doc);
            return myReturn;
        }

        /// <summary>
        /// Each matched element yields one header, and a missing Name or Value becomes an empty
        /// string instead of skipping the element, so count and order follow the XML. No match
        /// gives an empty list.
        /// </summary>
        protected static List<RestApiHeader> GetHeaders(XElement element, string xpath)
        {
            var headers = element.XPathSelectElements(xpath).Select(el => new { el, nameAtt = el.Attribute("Name") })
                .Select(ns => new { ns, valueAtt = ns.el.Attribute("Value") })
                .Select(param => new RestApiHeader
                {
                    Name = param.ns.nameAtt?.Value ?? string.Empty,
                    Value = param.valueAtt?.Value ?? string.Empty
                })
                .ToList();

            return headers;
        }

        /// <summary>
        /// Reads connection-level parameters; unlike the two-argument overload used for endpoints,
        /// a missing Name here yields an empty name rather than an exception.
        /// </summary>
        protected static List<RestApiEndPointParameter> GetParameters(XElement element)
        {
            var list = new List<RestApiEndPointParameter>();

            foreach (var xelement in element.XPathSelectElements("./Parameters/Parameter"))
            {
                // A parameter with no Type attribute is treated as System.String.
                var typeName = xelement.Attribute("Type")?.Value ?? "System.String";
                var name = xelement.Attribute("Name")?.Value ?? string.Empty;
                var description = xelement.Attribute("Description")?.Value ?? string.Empty;
                var key = xelement.Attribute("Key")?.Value ?? string.Empty;
                var requiredAttribute = xelement.Attribute("Required");
                // Required is false when absent; Convert.ToBoolean accepts "true" or "false" in
                // any case and throws FormatException for other text such as "yes" or "1".
                var isRequired = requiredAttribute != null && Convert.ToBoolean(requiredAttribute.Value);
                var item = new RestApiEndPointParameter(name, typeName, description, isRequired, key);
                list.Add(item);
            }

            return list;
        }

        /// <summary>
        /// The path starts at the document, so the root element must be Configuration for any
        /// endpoint to be found. A failure on any endpoint throws and aborts the whole load, so no
        /// partial list is returned.
        /// </summary>
        protected virtual List<IRestApiEndPoint> LoadEndPoints(XDocument root)
        {
            var list = new List<IRestApiEndPoint>();
            foreach (var xelement in root.XPathSelectElements("./Configuration/EndPoints/EndPoint"))
            {
                var nameAttribute = xelement.Attribute("Name");
                var urlAttribute = xelement.Attribute("Url");
                var rootJsonPathAttribute = xelement.Attribute("RootJsonPath");
                var apiUrlAttribute = xelement.Attribute("ApiUrl");
                var returnTypeAttribute = xelement.Attribute("ReturnType");
                var httpMethodAttribute = xelement.Attribute("HttpMethod");
                if (nameAttribute == null)
                {
                    // Name is mandatory because it is also passed into the parameter and
                    // output-column readers for their error messages.
                    throw new Exception("The name parameter for an endpoint is missing from the configuration. All endpoints must have a name.");
                }

                if (urlAttribute == null)
                {
                    throw new Exception("The url parameter for an endpoint is missing from the configuration. All endpoints must have a url.");
                }

                var rootPath = string.Empty;
                if (rootJsonPathAttribute != null)
                {
                    rootPath = rootJsonPathAttribute.Value;
                }

                var apiUrl = string.Empty;
                if (apiUrlAttribute != null)
                {
                    apiUrl = apiUrlAttribute.Value;
                }

                // An endpoint without ReturnType or HttpMethod defaults to String and Get.
                var output = ApiReturnFormat.String;
                var httpMethod = WebRequestMethod.Get;
                if (returnTypeAttribute != null)
                {
                    // Enum.Parse here is case-sensitive and throws ArgumentException for unknown
                    // names; numeric text is also accepted and cast.
                    output = (ApiReturnFormat)Enum.Parse(typeof(ApiReturnFormat), returnTypeAttribute.Value);
                }

                if (httpMethodAttribute != null)
                {
                    httpMethod = (WebRequestMethod)Enum.Parse(typeof(WebRequestMethod), httpMethodAttribute.Value);
                }

                // Parameters uses the two-argument overload, so an unnamed endpoint parameter
                // fails with the endpoint's name in the message.
                var restApiEndPoint = new RestApiEndPoint(nameAttribute.Value, urlAttribute.Value, rootPath, apiUrl)
                {
                    ReturnType = output,
                    HttpMethod = httpMethod,
                    Parameters = GetParameters(xelement, nameAttribute.Value),
                    Paging = GetPaging(xelement),
                    OutputColumns = GetOutputColumns(xelement, nameAttribute.Value),
                    PostBody = GetPostBody(xelement),
                    XmlNamespaces = GetXmlNamespaces(xelement),
                    Headers = GetCustomHeaders(xelement),
                    AuthenticationResults = GetAuthenticationResults(xelement)
                };

                list.Add(restApiEndPoint);
            }

            return list;
        }

        #region Endpoint Parser Helpers

        /// <summary>
        /// Returns null when the endpoint has no Paging element. Missing string attributes stay
        /// null rather than empty, and IsPagingTokenUrl is false unless present and true.
        /// </summary>
        private static RestApiPaging GetPaging(XElement endPoint)
        {
            var pagingElement = endPoint.XPathSelectElement("./Paging");
            if (pagingElement == null)
            {
                return null;
            }

            var pagingTokenAttribute = pagingElement.Attribute("PagingToken");
            var isFinishedPagingValueAttribute = pagingElement.Attribute("IsFinishedPagingValue");
            var pagingQueryStringValueAttribute = pagingElement.Attribute("PagingQueryStringValue");
            var isPagingTokenUrlAttribute = pagingElement.Attribute("IsPagingTokenUrl");
            return new RestApiPaging
            {
                PagingToken = pagingTokenAttribute?.Value,
                PagingQueryStringValue = pagingQueryStringValueAttribute?.Value,
                IsFinishedPagingValue = isFinishedPagingValueAttribute?.Value,
                IsPagingTokenUrl = isPagingTokenUrlAttribute != null && Convert.ToBoolean(isPagingTokenUrlAttribute.Value)
            };
        }

        /// <summary>
        /// Each Namespace element becomes one prefix and URI pair, with empty strings for missing
        /// attributes.
        /// </summary>
        private List<RestApiXmlNamespace> GetXmlNamespaces(XElement endPoint)
        {
            var headers = endPoint.XPathSelectElements("./XmlNamespaces/Namespace").Select(el => new { el, prefixAtt = el.Attribute("Prefix") })
                .Select(ns => new { ns, uriAtt = ns.el.Attribute("Uri") })
                .Select(param => new RestApiXmlNamespace
                {
                    Prefix = param.ns.prefixAtt?.Value ?? string.Empty,
                    Uri = param.uriAtt?.Value ?? string.Empty
                })
                .ToList();
            return headers;
        }

        /// <summary>
        /// Each Result element becomes one Name and Value pair, with empty strings for missing
        /// attributes.
        /// </summary>
        private List<RestApiAuthenticationResult> GetAuthenticationResults(XElement endPoint)
        {
            var headers = endPoint.XPathSelectElements("./AuthenticationResults/Result").Select(el => new { el, nameAtt = el.Attribute("Name") })
                .Select(ns => new { ns, valueAtt = ns.el.Attribute("Value") })
                .Select(param => new RestApiAuthenticationResult
                {
                    Name = param.ns.nameAtt?.Value ?? string.Empty,
                    Value = param.valueAtt?.Value ?? string.Empty
                })
                .ToList();
            return headers;
        }

        /// <summary>
        /// Reads endpoint-level headers with the same Name and Value defaults as GetHeaders; the
        /// extra projection step leaves the result unchanged.
        /// </summary>
        private List<RestApiHeader> GetCustomHeaders(XElement endPoint)
        {
            var headers = endPoint.XPathSelectElements("./Headers/Header").Select(el => new { el, nameAtt = el.Attribute("Name") })
                .Select(ns => new { ns, valueAtt = ns.el.Attribute("Value") })
                .Select(param => new
                {
                    param,
                    name = param.ns.nameAtt?.Value ?? string.Empty
                })
                .Select(@t => new RestApiHeader
                {
                    Name = t.name,
                    Value = t.param.valueAtt?.Value ?? string.Empty
                })
                .ToList();
            return headers;
        }

        /// <summary>
        /// XElement.Value joins all descendant text, and a missing PostBody element gives an empty
        /// string.
        /// </summary>
        private static string GetPostBody(XElement endPoint) => endPoint.XPathSelectElement("./PostBody")?.Value ?? string.Empty;

        /// <summary>
        /// Builds one OutputColumn per OutputColumn element, and an endpoint with none gets an
        /// empty list.
        /// </summary>
        protected virtual List<OutputColumn> GetOutputColumns(XElement endPoint, string currentElementName)
        {
            var list = new List<OutputColumn>();
            foreach (var xelement in endPoint.XPathSelectElements("./OutputColumns/OutputColumn"))
            {
                // DataType must be a numeric code, cast directly to the enum, and non-numeric text
                // throws FormatException. This runs before the Name check, so a bad DataType is
                // reported ahead of a missing name.
                var dataType = xelement.Attribute("DataType") != null ? (DataType)Convert.ToInt32(xelement.Attribute("DataType").Value) : DataType.DT_WSTR;
                var nameAttribute = xelement.Attribute("Name");
                if (nameAttribute == null)
                {
                    throw new XmlException(string.Format(CultureInfo.InvariantCulture, "Could not load configuration file. There is an output column attribute with a missing name element in the '{0}' section.", currentElementName));
                }

                var value = nameAttribute.Value;
                var lengthAttribute = xelement.Attribute("Length");
                // Length, Precision, Scale and CodePage each default to 0 when absent, and each
                // throws FormatException on non-numeric text.
                var length = lengthAttribute == null ? 0 : Convert.ToInt32(lengthAttribute.Value);
                var precisionAttribute = xelement.Attribute("Precision");
                var precision = precisionAttribute == null ? 0 : Convert.ToInt32(precisionAttribute.Value);
                var scaleAttribute = xelement.Attribute("Scale");
                var scale = scaleAttribute == null ? 0 : Convert.ToInt32(scaleAttribute.Value);
                var codePageAttribute = xelement.Attribute("CodePage");
                var codePage = codePageAttribute == null ? 0 : Convert.ToInt32(codePageAttribute.Value);
                var tokenPathAttribute = xelement.Attribute("TokenPath");
                // TokenPath is stored as the column's ColumnMetadata, and an absent attribute
                // leaves it empty.
                var colMetadata = tokenPathAttribute == null ? string.Empty : Convert.ToString(tokenPathAttribute.Value);
                // LineageID is set to 0 for every column read here.
                var item = new OutputColumn
                {
                    Name = value,
                    CodePage = codePage,
                    ColumnMetadata = colMetadata,
                    DataType = dataType,
                    Length = length,
                    Precision = precision,
                    Scale = scale,
                    LineageID = 0
                };

                list.Add(item);
            }

            return list;
        }

        /// <summary>
        /// Endpoint-level parameters with the same Type, Description, Key and Required defaults as
        /// the static overload, except that Name is mandatory.
        /// </summary>
        protected virtual List<RestApiEndPointParameter> GetParameters(XElement endPoint, string currentElementName)
        {
            var list = new List<RestApiEndPointParameter>();

            foreach (var xelement in endPoint.XPathSelectElements("./Parameters/Parameter"))
            {
                var typeName = xelement.Attribute("Type")?.Value ?? "System.String";
                var nameAttribute = xelement.Attribute("Name");
                // A nameless parameter throws XmlException naming the endpoint, which stops the
                // whole configuration load.
                if (nameAttribute == null)
                {
                    throw new XmlException(string.Format(CultureInfo.InvariantCulture, "Could not load configuration file. There is an attribute with a missing name element in the '{0}'.", currentElementName));
                }

                var name = nameAttribute.Value;
                var description = xelement.Attribute("Description")?.Value ?? string.Empty;
                var key = xelement.Attribute("Key")?.Value ?? string.Empty;
                var requiredAttribute = xelement.Attribute("Required");
                var isRequired = requiredAttribute != null && Convert.ToBoolean(requiredAttribute.Value);
                var item = new RestApiEndPointParameter(name, typeName, description, isRequired, key);
                list.Add(item);
            }

            return list;
        }

        #endregion
    }
}
