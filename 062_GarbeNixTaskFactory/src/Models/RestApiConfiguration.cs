/*
 * Reads an XML configuration file and turns it into a list of REST endpoint descriptions.
 * LoadConfiguration checks the path, parses the whole file into an XDocument, and passes the root
 * element to LoadEndPoints. LoadEndPoints walks each EndPoints/EndPoint element and builds one
 * RestApiEndPoint from its attributes, using the Get* helpers to read that endpoint's own child
 * sections. The file name is stored in a field before parsing, so the column and parameter helpers
 * can name it in their error messages.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Holds the last successfully loaded endpoint list in EndPoints, which the virtual loader
    /// methods let subclasses reshape.
    /// </summary>
    public class RestApiConfiguration : IRestApiConfiguration
    {
        /// <summary>
        /// Set by LoadConfiguration once the path checks pass, and read only by the XmlException
        /// messages in GetOutputColumns and GetParameters; it stays null until a load gets that
        /// far.
        /// </summary>
        private string _configurationFileName;

        /// <summary>
        /// Starts with an empty list so EndPoints is never null before the first load.
        /// </summary>
        public RestApiConfiguration()
        {
            EndPoints = new List<IRestApiEndPoint>();
        }

        public virtual void LoadConfiguration(string configurationFile)
        {
            // A null path and an empty path both raise ArgumentNullException.
            if (string.IsNullOrEmpty(configurationFile))
            {
                throw new ArgumentNullException("configurationFile");
            }

            // File.Exists also returns false for a directory, an invalid path or a path the caller
            // cannot read, so all of these end up here.
            if (!File.Exists(configurationFile))
            {
                throw new ArgumentException(string.Format(CultureInfo.InvariantCulture, "Configuration file '{0}' does not exist.", configurationFile));
            }

            _configurationFileName = configurationFile;
            // DtdProcessing.Parse lets a file with a DOCTYPE load instead of throwing, as it would
            // under the default Prohibit setting. A null XmlResolver keeps external references
            // from being fetched, and IgnoreWhitespace drops whitespace-only text nodes.
            XmlReaderSettings settings = new XmlReaderSettings
            {
                DtdProcessing = DtdProcessing.Parse,
                XmlResolver = null,
                IgnoreWhitespace = true
            };
            XElement root;
            // The reader is disposed once the load finishes; the XDocument already holds the whole
            // tree in memory, so root stays usable afterwards.
            using (XmlReader reader = XmlReader.Create(configurationFile, settings))
            {
                root = XDocument.Load(reader).Root;
            }
            // Assigned only after every endpoint has parsed, so any exception leaves the previous
            // EndPoints list unchanged, though _configurationFileName has already moved on.
            EndPoints = LoadEndPoints(root);
        }

        protected virtual List<IRestApiEndPoint> LoadEndPoints(XElement root)
        {
            // The XPath is relative to the root, so the root element's own name is never checked.
            // A file with no matching elements yields an empty list rather than an error.
            IEnumerable<XElement> endPointElements = root.XPathSelectElements("./EndPoints/EndPoint");
            List<IRestApiEndPoint> endPoints = new List<IRestApiEndPoint>();

            foreach (XElement endPointElement in endPointElements)
            {
                XAttribute nameAtt = endPointElement.Attribute("Name");
                XAttribute urlAtt = endPointElement.Attribute("Url");
                XAttribute jsonPathAtt = endPointElement.Attribute("RootJsonPath");
                XAttribute apiUrlAtt = endPointElement.Attribute("ApiUrl");
                XAttribute returnTypeAtt = endPointElement.Attribute("ReturnType");
                XAttribute httpMethodAtt = endPointElement.Attribute("HttpMethod");

                // Name and Url are the only required attributes; leaving out either one aborts the
                // whole load with a plain Exception.
                if (nameAtt == null)
                {
                    throw new Exception("The name parameter for an endpoint is missing from the configuration. All endpoints must have a name.");
                }

                if (urlAtt == null)
                {
                    throw new Exception(string.Format("The url parameter for an endpoint is missing from the configuration. All endpoints must have a url."));
                }

                // Optional string attributes fall back to an empty string, not null.
                string rootJsonPath = string.Empty;
                if (jsonPathAtt != null)
                {
                    rootJsonPath = jsonPathAtt.Value;
                }

                string apiUrl = string.Empty;
                if (apiUrlAtt != null)
                {
                    apiUrl = apiUrlAtt.Value;
                }

                // Without ReturnType or HttpMethod attributes, an endpoint is treated as a GET
                // request returning JSON.
                ApiReturnFormat returnFormat = ApiReturnFormat.Json;
                WebRequestMethod httpMethod = WebRequestMethod.Get;

                if (returnTypeAtt != null)
                {
                    // Enum.Parse here is case-sensitive. ReturnType="Json" parses, but a
                    // misspelled name throws ArgumentException, and a numeric string is cast even
                    // if no member has that value.
                    returnFormat = (ApiReturnFormat)Enum.Parse(typeof(ApiReturnFormat), returnTypeAtt.Value);
                }

                if (httpMethodAtt != null)
                {
                    httpMethod = (WebRequestMethod)Enum.Parse(typeof(WebRequestMethod), httpMethodAtt.Value);
                }

                // The endpoint name is passed to the column and parameter helpers only so their
                // error messages can say which endpoint is broken.
                RestApiEndPoint endPoint = new RestApiEndPoint(nameAtt.Value, urlAtt.Value, rootJsonPath, apiUrl)
                {
                    ReturnType = returnFormat,
                    HttpMethod = httpMethod,
                    Parameters = GetParameters(endPointElement, nameAtt.Value),
                    Paging = GetPaging(endPointElement),
                    OutputColumns = GetOutputColumns(endPointElement, nameAtt.Value),
                    PostBody = GetPostBody(endPointElement),
                    XmlNamespaces = GetXmlNamespace(endPointElement),
                    Headers = GetHeaders(endPointElement),
                    AuthenticationResults = GetAuthenticationResults(endPointElement)
                };

                endPoints.Add(endPoint);
            }

            return endPoints;
        }

        private static RestApiPaging GetPaging(XElement endPointElement)
        {
            // Only the first Paging child is read. Without one, the method returns null, so Paging
            // on the endpoint can be null.
            XElement pagingElement = endPointElement.XPathSelectElement("./Paging");
            if (pagingElement == null)
            {
                return null;
            }

            XAttribute pagingTokenAtt = pagingElement.Attribute("PagingToken");
            XAttribute isFinishedTokenAtt = pagingElement.Attribute("IsFinishedPagingValue");
            XAttribute pagingQueryStringValueAtt = pagingElement.Attribute("PagingQueryStringValue");
            XAttribute isPagingTokenUrlAtt = pagingElement.Attribute("IsPagingTokenUrl");

            // Unlike the other helpers, missing paging attributes become null rather than an empty
            // string. Convert.ToBoolean accepts "true" or "False" in any case, but throws
            // FormatException for values such as "1" or "yes".
            return new RestApiPaging
                       {
                           PagingToken = pagingTokenAtt == null ? null : pagingTokenAtt.Value,
                           PagingQueryStringValue = pagingQueryStringValueAtt == null
                                                        ? null
                                                        : pagingQueryStringValueAtt.Value,
                           IsFinishedPagingValue = isFinishedTokenAtt == null ? null : isFinishedTokenAtt.Value,
                           IsPagingTokenUrl = isPagingTokenUrlAtt != null && Convert.ToBoolean(isPagingTokenUrlAtt.Value)
                       };
        }

        private List<RestApiXmlNamespace> GetXmlNamespace(XElement endPointElement)
        {
            // Each Namespace element is paired with its Prefix and then its Uri attribute through
            // anonymous types. A missing attribute becomes an empty string, and entries keep their
            // document order.
            return
                endPointElement.XPathSelectElements("./XmlNamespaces/Namespace")
                               .Select(ns => new {ns, prefixAtt = ns.Attribute("Prefix")})
                               .Select(@t => new {@t, uriAtt = @t.ns.Attribute("Uri")})
                               .Select(
                                   @t =>
                                   new RestApiXmlNamespace
                                       {
                                           Prefix = @t.t.prefixAtt == null ? string.Empty : @t.t.prefixAtt.Value,
                                           Uri = @t.uriAtt == null ? string.Empty : @t.uriAtt.Value
                                       })
                               .ToList();
        }

        private List<RestApiAuthenticationResult> GetAuthenticationResults(XElement endPointElement)
        {
            // Works the same way as GetXmlNamespace for AuthenticationResults/Result: missing Name
            // or Value becomes an empty string, and duplicate names are all kept.
            return endPointElement.XPathSelectElements("./AuthenticationResults/Result")
                .Select(t => new { t, nameAtt = t.Attribute("Name") })
                .Select(t => new { t, valueAtt = t.t.Attribute("Value") })
                .Select(
                    t =>
                        new RestApiAuthenticationResult
                        {
                            Name = t.t.nameAtt == null ? string.Empty : t.t.nameAtt.Value,
                            Value = t.valueAtt == null ? string.Empty : t.valueAtt.Value
                        }).ToList();
        }

        /// <summary>
        /// Headers are kept in document order with no merging, so a repeated header name produces
        /// two entries.
        /// </summary>
        private List<RestApiHeader> GetHeaders(XElement endPointElement)
        {
            return endPointElement.XPathSelectElements("./Headers/Header")
                .Select(t => new { t, nameAtt = t.Attribute("Name") })
                .Select(t => new { t, valueAtt = t.t.Attribute("Value") })
                .Select(
                    t =>
                        new RestApiHeader
                        {
                            Name = t.t.nameAtt == null ? string.Empty : t.t.nameAtt.Value,
                            Value = t.valueAtt == null ? string.Empty : t.valueAtt.Value
                        }).ToList();
        }

        private static string GetPostBody(XElement endPointElement)
        {
            // XElement.Value joins the text of all descendants, so any markup nested inside
            // PostBody is flattened to its text. A missing PostBody element gives an empty string.
            string postBody = endPointElement.XPathSelectElement("./PostBody")?.Value;
            if (postBody == null)
            {
                postBody = string.Empty;
            }

            return postBody;
        }

        protected virtual List<OutputColumn> GetOutputColumns(XElement endPoint, string currentElementName)
        {
            IEnumerable<XElement> outputColumnElements = endPoint.XPathSelectElements("./OutputColumns/OutputColumn");
            List<OutputColumn> outputColumns = new List<OutputColumn>();

            foreach (XElement outputColumn in outputColumnElements)
            {
                XAttribute dataTypeAtt = outputColumn.Attribute("DataType");
                // DataType is read as the enum's integer code, and DT_WSTR is used when it is
                // absent. A name such as "DT_I4" makes Convert.ToInt32 throw FormatException, and
                // the cast does not check that the number is a defined member.
                DataType dt = dataTypeAtt == null ? DataType.DT_WSTR : (DataType)Convert.ToInt32(dataTypeAtt.Value);

                XAttribute nameAtt = outputColumn.Attribute("Name");
                // A column without a Name stops the load. The message reports the endpoint name
                // and the configuration file path.
                if (nameAtt == null)
                {
                    throw new XmlException(
                        string.Format(
                            CultureInfo.InvariantCulture,
                            "Could not load configuration file. There is an attribute with a missing name element in the '{0}' section of '{1}'",
                            currentElementName,
                            _configurationFileName));
                }

                string name = nameAtt.Value.ToString();

                XAttribute lengthAtt = outputColumn.Attribute("Length");
                // Length, Precision, Scale and CodePage each default to 0 when absent, and throw
                // FormatException on non-numeric text.
                int length = lengthAtt == null ? 0 : Convert.ToInt32(lengthAtt.Value);

                XAttribute precisionAtt = outputColumn.Attribute("Precision");
                int precision = precisionAtt == null ? 0 : Convert.ToInt32(precisionAtt.Value);

                XAttribute scaleAtt = outputColumn.Attribute("Scale");
                int scale = scaleAtt == null ? 0 : Convert.ToInt32(scaleAtt.Value);

                XAttribute codePageAtt = outputColumn.Attribute("CodePage");
                int codePage = codePageAtt == null ? 0 : Convert.ToInt32(codePageAtt.Value);

                XAttribute jsonPathAtt = outputColumn.Attribute("TokenPath");
                // The column's TokenPath is stored in ColumnMetadata, which is where the column's
                // extraction path travels with the column.
                string tokenPath = jsonPathAtt == null ? string.Empty : Convert.ToString(jsonPathAtt.Value);

                OutputColumn column = new OutputColumn
                {
                    Name = name,
                    CodePage = codePage,
                    ColumnMetadata = tokenPath,
                    DataType = dt,
                    Length = length,
                    Precision = precision,
                    Scale = scale,
                    LineageID = 0
                };

                outputColumns.Add(column);
            }

            return outputColumns;
        }

        protected virtual List<RestApiEndPointParameter> GetParameters(XElement endPoint, string currentElementName)
        {
            IEnumerable<XElement> paramaterElements = endPoint.XPathSelectElements("./Parameters/Parameter");
            List<RestApiEndPointParameter> parameters = new List<RestApiEndPointParameter>();

            foreach (XElement parameter in paramaterElements)
            {
                XAttribute dataTypeAtt = parameter.Attribute("Type");
                // The type is kept as a type-name string and is not resolved here. It defaults to
                // "System.String" when Type is absent.
                string dataType = dataTypeAtt?.Value ?? "System.String";

                XAttribute nameAtt = parameter.Attribute("Name");
                if (nameAtt == null)
                {
                    throw new XmlException(
                        string.Format(
                            CultureInfo.InvariantCulture,
                            "Could not load configuration file. There is an attribute with a missing name element in the '{0}' section of '{1}'",
                            currentElementName,
                            _configurationFileName));
                }
                string name = nameAtt.Value;

                XAttribute descAtt = parameter.Attribute("Description");
                string description = descAtt == null ? string.Empty : descAtt.Value;

                XAttribute requiredAtt = parameter.Attribute("Required");
                // Parameters are optional unless Required parses as true; the same
                // Convert.ToBoolean rules as IsPagingTokenUrl apply.
                bool required = requiredAtt != null && Convert.ToBoolean(requiredAtt.Value);

                RestApiEndPointParameter endPointParameter = new RestApiEndPointParameter(
                    name,
                    dataType,
                    description,
                    required);

                parameters.Add(endPointParameter);
            }

            return parameters;
        }

        /// <summary>
        /// The setter is public, and LoadConfiguration replaces the whole list on each successful
        /// load rather than appending to it.
        /// </summary>
        public List<IRestApiEndPoint> EndPoints { get; set; }
    }
}
