/*
 * Extends the inherited views service client. Each request gets the Cookie string and, when
 * UseClaimsHeader is set, a forms-auth header. GetViewCollection turns a SoapException into a
 * plain Exception carrying the first fault-detail child's text.
 */
using System;
using System.Net;
using System.Web.Services.Protocols;
using System.Xml;
using GarbeNix.TaskFactory.ConnectionManagers.ViewsService;

namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    internal class ViewsWrapper : Views
    {
        protected override WebRequest GetWebRequest(Uri uri)
        {
            WebRequest request = base.GetWebRequest(uri);

            if (!string.IsNullOrEmpty(Cookie))
            {
                request.Headers.Add("Cookie", Cookie);
            }

            if (UseClaimsHeader)
            {
                request.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f");
            }

            return request;
        }

        /// <summary>
        /// Hides the base method rather than overriding it, so callers holding a Views-typed
        /// reference bypass the rewriting.
        /// </summary>
        public XmlNode GetViewCollection(string listName)
        {
            XmlNode node = null;

            try
            {
                node = base.GetViewCollection(listName);
            }
            catch (SoapException soapException)
            {
                _ThrowException(soapException);
            }

            // Null is not returned on a fault, because that path always throws.
            return node;
        }

        public string Cookie { get; set; }
        public bool UseClaimsHeader { get; set; }

        private void _ThrowException(SoapException exception)
        {
            throw new Exception(exception.Detail.ChildNodes[0].InnerText);
        }
    }
}
