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
    public abstract class RestConnectionConfigurationLoader
    {
        protected abstract RestConnectionConfiguration GetConnectionConfiguration(XElement doc);
        protected abstract RestConnectionConfiguration GetBaseConnectionConfiguration();
        protected abstract string ConnectionManagerElementPath { get; }

        public RestConnectionConfiguration LoadConfiguration(string filePath)
        {
            // With XmlResolver set to null, a DTD is parsed but nothing it refers to outside the
            // file is fetched.
            var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Parse, XmlResolver = null };
            XDocument doc;
            using (var reader = XmlReader.Create(filePath, settings))
            {
                doc = XDocument.Load(reader);
            }

            // This returns only the first match for the subclass's path. Any further matching
            // elements are ignored.
            var connectionMangerElement = doc.XPathSelectElement(ConnectionManagerElementPath);
            RestConnectionConfiguration myReturn = null;

            if (connectionMangerElement != null)
            {
                // The configuration object must exist first. The three assignments below then
                // replace whatever lists it was built with.
                myReturn = GetConnectionConfiguration(connectionMangerElement);
                myReturn.Parameters = GetParameters(connectionMangerElement);
                myReturn.Headers = GetHeaders(connectionMangerElement, "./Headers/Header");
                myReturn.ConnectionManagerHeaders = GetHeaders(connectionMangerElement, "./ConnectionManagerHeaders/Header");
            }
            else
            {
                // When no connection manager element matches, Parameters, Headers and
                // ConnectionManagerHeaders are left as the base configuration sets them.
                myReturn = GetBaseConnectionConfiguration();
            }

            // Endpoints are read from the whole document, not from the connection manager element,
            // so they load even when the base configuration is used. The path is relative to the
            // document, so only EndPoint elements under a top-level Configuration/EndPoints are
            // found.
            myReturn.EndPoints = LoadEndPoints(doc);
            return myReturn;
        }

        protected static List<RestApiHeader> GetHeaders(XElement element, string xpath)
        {
            // Header elements without Name or Value get empty strings instead of being skipped.
            // Duplicates are kept in document order.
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
        /// Unlike the endpoint overload, a parameter with no Name is kept with an empty name rather
        /// than rejected. A missing Type defaults to "System.String".
        /// </summary>
        protected static List<RestApiEndPointParameter> GetParameters(XElement element)
        {
            var list = new List<RestApiEndPointParameter>();

            foreach (var xelement in element.XPathSelectElements("./Parameters/Parameter"))
            {
                var text = xelement.Attribute("Type")?.Value ?? "System.String";
                var text2 = xelement.Attribute("Name")?.Value ?? string.Empty;
                var description = xelement.Attribute("Description")?.Value ?? string.Empty;
                var text3 = xelement.Attribute("Key")?.Value ?? string.Empty;
                var xattribute = xelement.Attribute("Required");
                // Convert.ToBoolean takes only "True" or "False", in any case and with surrounding
                // whitespace. Values such as "1" or "yes" throw FormatException. A missing
                // attribute means not required.
                var isRequired = xattribute != null && Convert.ToBoolean(xattribute.Value);
                var item = new RestApiEndPointParameter(text2, text, description, isRequired, text3);
                list.Add(item);
            }

            return list;
        }

        protected virtual List<IRestApiEndPoint> LoadEndPoints(XDocument root)
        {
            var list = new List<IRestApiEndPoint>();
            foreach (var xelement in root.XPathSelectElements("./Configuration/EndPoints/EndPoint"))
            {
                var xattribute = xelement.Attribute("Name");
                var xattribute2 = xelement.Attribute("Url");
                var xattribute3 = xelement.Attribute("RootJsonPath");
                var xattribute4 = xelement.Attribute("ApiUrl");
                var xattribute5 = xelement.Attribute("ReturnType");
                var xattribute6 = xelement.Attribute("HttpMethod");
                // Name is checked before Url, so an endpoint missing both reports only the missing
                // name.
                if (xattribute == null)
                {
                    throw new Exception("The name parameter for an endpoint is missing from the configuration. All endpoints must have a name.");
                }

                if (xattribute2 == null)
                {
                    throw new Exception("The url parameter for an endpoint is missing from the configuration. All endpoints must have a url.");
                }

                var rootPath = string.Empty;
                if (xattribute3 != null)
                {
                    rootPath = xattribute3.Value;
                }

                var apiUrl = string.Empty;
                if (xattribute4 != null)
                {
                    apiUrl = xattribute4.Value;
                }

                // These are the defaults when the attributes are absent: a String return format
                // and a GET request.
                var output = ApiReturnFormat.String;
                var httpMethod = WebRequestMethod.Get;
                if (xattribute5 != null)
                {
                    // Enum.Parse is case-sensitive and throws ArgumentException for an unknown
                    // name. It also accepts a numeric string, so "7" parses even if no member has
                    // that value.
                    output = (ApiReturnFormat)Enum.Parse(typeof(ApiReturnFormat), xattribute5.Value);
                }

                if (xattribute6 != null)
                {
                    httpMethod = (WebRequestMethod)Enum.Parse(typeof(WebRequestMethod), xattribute6.Value);
                }

                // Name and Url are required constructor arguments. RootJsonPath and ApiUrl become
                // empty strings when absent.
                var restApiEndPoint = new RestApiEndPoint(xattribute.Value, xattribute2.Value, rootPath, apiUrl)
                {
                    ReturnType = output,
                    HttpMethod = httpMethod,
                    Parameters = GetParameters(xelement, xattribute.Value),
                    Paging = GetPaging(xelement),
                    OutputColumns = GetOutputColumns(xelement, xattribute.Value),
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

        private static RestApiPaging GetPaging(XElement endPoint)
        {
            var obj = endPoint.XPathSelectElement("./Paging");
            if (obj == null)
            {
                // Having no Paging element yields null, not an empty paging object, so callers
                // must check for null.
                return null;
            }

            var xattribute = obj.Attribute("PagingToken");
            var xattribute2 = obj.Attribute("IsFinishedPagingValue");
            var xattribute3 = obj.Attribute("PagingQueryStringValue");
            var xattribute4 = obj.Attribute("IsPagingTokenUrl");
            // Token and value attributes stay null when absent. Only IsPagingTokenUrl gets a
            // default, which is false.
            return new RestApiPaging
            {
                PagingToken = xattribute?.Value,
                PagingQueryStringValue = xattribute3?.Value,
                IsFinishedPagingValue = xattribute2?.Value,
                IsPagingTokenUrl = xattribute4 != null && Convert.ToBoolean(xattribute4.Value)
            };
        }

        private List<RestApiXmlNamespace> GetXmlNamespaces(XElement endPoint)
        {
            // Missing Prefix or Uri becomes an empty string, so a namespace with no prefix is
            // still added.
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

        private List<RestApiAuthenticationResult> GetAuthenticationResults(XElement endPoint)
        {
            // Each Result element gives one name/value pair. Missing attributes become empty
            // strings.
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

        private List<RestApiHeader> GetCustomHeaders(XElement endPoint)
        {
            // Only Header elements directly under this endpoint's Headers are read, separately
            // from the connection-level headers.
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
        /// XElement.Value joins all descendant text, so markup inside PostBody is flattened to
        /// text. A missing element gives an empty body.
        /// </summary>
        private static string GetPostBody(XElement endPoint) => endPoint.XPathSelectElement("./PostBody")?.Value ?? string.Empty;

        protected virtual List<OutputColumn> GetOutputColumns(XElement endPoint, string currentElementName)
        {
            var list = new List<OutputColumn>();
            foreach (var xelement in endPoint.XPathSelectElements("./OutputColumns/OutputColumn"))
            {
                // DataType is stored as its integer value and cast without range checks. A
                // non-numeric value makes Convert.ToInt32 throw FormatException. A missing
                // attribute defaults to DT_WSTR.
                var dataType = xelement.Attribute("DataType") != null ? (DataType)Convert.ToInt32(xelement.Attribute("DataType").Value) : DataType.DT_WSTR;
                var xattribute = xelement.Attribute("Name");
                if (xattribute == null)
                {
                    throw new XmlException(string.Format(CultureInfo.InvariantCulture, "Could not load configuration file. There is an output column attribute with a missing name element in the '{0}' section.", currentElementName));
                }

                var value = xattribute.Value;
                var xattribute2 = xelement.Attribute("Length");
                // Length, Precision, Scale and CodePage default to 0 when absent. Each throws
                // FormatException if the value is not an integer.
                var length = xattribute2 == null ? 0 : Convert.ToInt32(xattribute2.Value);
                var xattribute3 = xelement.Attribute("Precision");
                var precision = xattribute3 == null ? 0 : Convert.ToInt32(xattribute3.Value);
                var xattribute4 = xelement.Attribute("Scale");
                var scale = xattribute4 == null ? 0 : Convert.ToInt32(xattribute4.Value);
                var xattribute5 = xelement.Attribute("CodePage");
                var codePage = xattribute5 == null ? 0 : Convert.ToInt32(xattribute5.Value);
                var xattribute6 = xelement.Attribute("TokenPath");
                // TokenPath is stored as the column metadata. A missing attribute gives an empty
                // string.
                var colMetadata = xattribute6 == null ? string.Empty : Convert.ToString(xattribute6.Value);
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
        /// Endpoint parameters must have a Name, and the endpoint name is passed only to place it
        /// in the error message. Other attributes fall back to the same defaults as the
        /// connection-level parameters.
        /// </summary>
        protected virtual List<RestApiEndPointParameter> GetParameters(XElement endPoint, string currentElementName)
        {
            var list = new List<RestApiEndPointParameter>();

            foreach (var xelement in endPoint.XPathSelectElements("./Parameters/Parameter"))
            {
                var text = xelement.Attribute("Type")?.Value ?? "System.String";
                var xattribute = xelement.Attribute("Name");
                if (xattribute == null)
                {
                    throw new XmlException(string.Format(CultureInfo.InvariantCulture, "Could not load configuration file. There is an attribute with a missing name element in the '{0}'.", currentElementName));
                }

                var text2 = xattribute.Value;
                var description = xelement.Attribute("Description")?.Value ?? string.Empty;
                var text3 = xelement.Attribute("Key")?.Value ?? string.Empty;
                var xattribute2 = xelement.Attribute("Required");
                var isRequired = xattribute2 != null && Convert.ToBoolean(xattribute2.Value);
                var item = new RestApiEndPointParameter(text2, text, description, isRequired, text3);
                list.Add(item);
            }

            return list;
        }

        #endregion
    }
}
