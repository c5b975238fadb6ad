/*
 * Decides whether an authentication response contains an expected token by querying the response
 * text, as JSON with a JSONPath through Json.NET or as XML with an XPath expression. The public
 * method picks the query by return format and throws on any other format.
 */
using Newtonsoft.Json.Linq;

using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Xml.Linq;
using System.Xml.XPath;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public static class RestAuthenticationSuccessCheck
    {
        #region static methods
        public static bool CheckSuccessfulAuthentication(string results, Enums.ApiReturnFormat format,
            string successfulConnectionToken)
        {
            if (format == Enums.ApiReturnFormat.Json)
            {
                return CheckJsonSuccessfulAuthentication(results, successfulConnectionToken);
            }
            else if (format == Enums.ApiReturnFormat.Xml)
            {
                return CheckSuccessfulXmlAuthentication(results, successfulConnectionToken);
            }
            else
            {
                throw new Exception("Currently only JSON and XML formats are supported");
            }
        }

        #endregion
        #region private methods
        static bool CheckSuccessfulXmlAuthentication(string results, string successfulConnectionToken)
        {
            using (StringReader sr = new StringReader(results))
            {
                var xml = XDocument.Load(sr);

                // Any matching element counts as success, and an XPath that matches nothing gives
                // false.
                var list = xml.XPathSelectElements(successfulConnectionToken);
                return list.Any();
            }
        }
        static bool CheckJsonSuccessfulAuthentication(string results, string successfulConnectionToken)
        {
            var jsonObj = JObject.Parse(results);
            // An empty token, a token that fails to evaluate, or a token that matches nothing all
            // give false; only a failure to parse the results themselves escapes as an exception.
            if (!string.IsNullOrEmpty(successfulConnectionToken))
            {
                try
                {
                    var selectResult = jsonObj.SelectToken(successfulConnectionToken);
                    return (selectResult != null);
                }
                catch
                {
                }
            }
            return false;
        }
        #endregion
    }
}
