/*
 * Overrides endpoint loading so that each EndPoint element under EndPoints becomes a
 * MarketoApiEndPoint. The required Name and Url attributes are checked, and optional attributes
 * get defaults. Parameters and output columns come from the inherited helpers GetParameters and
 * GetOutputColumns.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using System.Xml.XPath;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Marketo.Models
{
    public class MarketoRestApiConfiguration : RestApiConfiguration
    {
        protected override List<IRestApiEndPoint> LoadEndPoints(XElement root)
        {
            // Only EndPoint elements directly under an EndPoints child of root are read. If there
            // are none, the result is an empty list.
            var xmlEndPoints = root.XPathSelectElements("./EndPoints/EndPoint");

            var endPoints = new List<IRestApiEndPoint>();

            foreach (var xmlEndPoint in xmlEndPoints)
            {
                var xmlName = xmlEndPoint.Attribute("Name");
                var xmlUrl = xmlEndPoint.Attribute("Url");
                var xmlRoot = xmlEndPoint.Attribute("RootJsonPath");
                var xmlApi = xmlEndPoint.Attribute("ApiUrl");
                var xmlUsesPagingToken = xmlEndPoint.Attribute("UsesPagingToken");
                var xmlDescribeEndPoint = xmlEndPoint.Attribute("DescribeEndPoint");
                var xmlDescribeEndPointRoot = xmlEndPoint.Attribute("DescribeEndPointRootJson");
                var xmlDescribeEndPointFields = xmlEndPoint.Attribute("DescribeEndPointFields");


                // A missing Name or Url throws and ends the whole load, so no partial list is
                // returned.
                if (xmlName == null)
                    throw new Exception(string.Format("The name parameter for an endpoint is missing from the configuration. All endpoints must have a name."));

                if (xmlUrl == null)
                    throw new Exception(string.Format("The url parameter for an endpoint is missing from the configuration. All endpoints must have a url."));

                // A missing RootJsonPath or ApiUrl becomes an empty string.
                var rootJsonPath = string.Empty;

                if (xmlRoot != null)
                    rootJsonPath = xmlRoot.Value;

                var apiHelpUrl = string.Empty;
                if (xmlApi != null)
                    apiHelpUrl = xmlApi.Value;

                var usesPagingToken = false;
                if (xmlUsesPagingToken != null)
                    usesPagingToken = Convert.ToBoolean(xmlUsesPagingToken.Value);

                var describeEndPoint = string.Empty;
                if (xmlDescribeEndPoint != null)
                    describeEndPoint = Convert.ToString(xmlDescribeEndPoint.Value);

                // Unlike RootJsonPath, the describe root defaults to "result" when the attribute
                // is absent.
                var describeEndPointRoot = "result";
                if (xmlDescribeEndPointRoot != null)
                    describeEndPointRoot = Convert.ToString(xmlDescribeEndPointRoot.Value);

                var describeEndPointFields = new Dictionary<string, string>();
                if (xmlDescribeEndPointFields != null)
                {
                    string fields = Convert.ToString(xmlDescribeEndPointFields.Value);

                    // The attribute holds comma-separated name:value pairs, so "id:Id,email:Email"
                    // maps id to Id and email to Email. A pair with no colon, or an empty
                    // attribute, throws at outputField[1], and a repeated name throws from Add.
                    // Whitespace is kept, and anything after a second colon is dropped.
                    foreach (var field in fields.Split(','))
                    {
                        string[] outputField = field.Split(':');

                        describeEndPointFields.Add(outputField[0], outputField[1]);
                    }
                 }


                var endPoint = new MarketoApiEndPoint(xmlName.Value, xmlUrl.Value, rootJsonPath, apiHelpUrl)
                {
                    UsesPagingToken = usesPagingToken,
                    DescribeEndPoint = describeEndPoint,
                    DescribeEndPointRootJson = describeEndPointRoot,
                    DescribeEndPointFields = describeEndPointFields,
                    Parameters = GetParameters(xmlEndPoint, xmlName.Value),
                    OutputColumns = GetOutputColumns(xmlEndPoint, xmlName.Value)
                };

               

                endPoints.Add(endPoint);
            }

            // Endpoints keep the order of their elements in the document.
            return endPoints;
        }
    }
}
