/*
 * Extends the inherited lists service client in two ways. Each web request gets the same cookie
 * and forms-auth header handling as the other wrappers. The three list calls catch SoapException
 * and rethrow a plain Exception whose message is the text of the fault detail's first child. Set
 * Cookie and UseClaimsHeader before calling, because GetWebRequest reads them as each request is
 * built.
 */
using System;
using System.Net;
using System.Web.Services.Protocols;
using System.Xml;
using GarbeNix.TaskFactory.ConnectionManagers.ListsService;

namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    internal class ListsWrapper : Lists
    {
        /// <summary>
        /// Declared without override, so it hides the base method: only calls through a
        /// ListsWrapper-typed reference get the fault rewriting.
        /// </summary>
        public XmlNode GetListAndView(string listName, string viewName)
        {
            XmlNode node = null;

            try
            {
                node = base.GetListAndView(listName, viewName);
            }
            catch (SoapException soapException)
            {
                _ThrowException(soapException);
            }

            // Reached only when the call succeeds, because _ThrowException always throws.
            return node;
        }


        public XmlNode GetListItems(string listName, string viewName, XmlNode query, XmlNode viewFields, string rowLimit,
            XmlNode queryOptions, string webID)
        {
            XmlNode node = null;

            try
            {
                node = base.GetListItems(listName, viewName, query, viewFields, rowLimit, queryOptions, webID);
            }
            catch (SoapException soapException)
            {
                _ThrowException(soapException);
            }

            return node;
        }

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

        public XmlNode UpdateListItems(string listName, XmlNode updates)
        {
            XmlNode node = null;

            try
            {
                node = base.UpdateListItems(listName, updates);
            }
            catch (SoapException soapException)
            {
                _ThrowException(soapException);
            }

            return node;
        }

        public string Cookie { get; set; }
        public bool UseClaimsHeader { get; set; }

        /// <summary>
        /// The new Exception carries no inner exception, so the SoapException's type and other
        /// details are not passed on.
        /// </summary>
        private void _ThrowException(SoapException exception)
        {
            throw new Exception(exception.Detail.ChildNodes[0].InnerText);
        }
    }
}
