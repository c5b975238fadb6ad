/*
 * Extends the inherited copy service client so every web request it builds carries the Cookie
 * string and, when UseClaimsHeader is set, an extra forms-auth header.
 */
using System.Net;
using GarbeNix.TaskFactory.ConnectionManagers.CopyService;

namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    internal class CopyWrapper : Copy
    {
        protected override WebRequest GetWebRequest(System.Uri uri)
        {
            WebRequest request = base.GetWebRequest(uri);

            // A null or empty Cookie adds no header.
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

        public string Cookie { get; set; }
        public bool UseClaimsHeader { get; set; }
    }
}
