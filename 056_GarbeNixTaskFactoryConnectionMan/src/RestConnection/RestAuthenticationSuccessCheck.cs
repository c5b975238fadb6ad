/*
 * Decides whether an authentication response counts as successful by looking for a configured
 * token in it. The public entry point picks a check by return format. XML responses are loaded and
 * queried with the token as an XPath expression. JSON responses are parsed and queried with the
 * token as a JSON path. Success means at least one match, and any other format throws.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public static class RestAuthenticationSuccessCheck
    {
        /// <summary>
        /// Check the results of the authentication to see if its a success
        /// </summary>
        public static bool CheckSuccessfulAuthentication(string results, Enums.ApiReturnFormat format, string successfulConnectionToken)
        {
            
            switch (format)
            {
                case Enums.ApiReturnFormat.Json:
                    return CheckJsonSuccessfulAuthentication(results, successfulConnectionToken);
                case Enums.ApiReturnFormat.Xml:
                    return CheckXmlSuccessfulAuthentication(results, successfulConnectionToken);
                default:
                    // A String format, which is used elsewhere in this code, also ends up here and
                    // throws.
                    throw new Exception("Invalid return format for the connection manager.");
            }
        }

        private static bool CheckXmlSuccessfulAuthentication(string results, string successfulConnectionToken)
        {
            using (StringReader reader = new StringReader(results))
            using (XmlReader xmlReader = XmlReader.Create(reader, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null }))
            {
                XDocument doc = XDocument.Load(xmlReader);
                var xPathResults = doc.XPathSelectElements(successfulConnectionToken);
                // Any stops at the first match. An invalid XPath expression throws out of this
                // method, unlike the JSON check, which returns false.
                return xPathResults.Any();
            }
        }

        private static bool CheckJsonSuccessfulAuthentication(string results, string successfulConnectionToken)
        {
            // Parsing runs before the token check, so a malformed or non-object body throws even
            // when no token is given.
            var obj = JObject.Parse(results);
            if (!string.IsNullOrEmpty(successfulConnectionToken))
            {
                try
                {
                    // SelectToken returns null when nothing matches, and throws when the path is
                    // malformed or matches several tokens; the catch turns that into false.
                    var token = obj.SelectToken(successfulConnectionToken);
                    return token != null;
                }
                catch (Exception)
                {
                    // error causes a false then!
                }
            }

            return false;
        }
    }
}
