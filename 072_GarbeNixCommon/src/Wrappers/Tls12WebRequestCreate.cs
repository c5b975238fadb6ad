using System;
using System.Diagnostics.CodeAnalysis;
using System.Net;

namespace GarbeNix.Common.Wrappers
{
    /// <summary>
    /// Web Request Create
    /// </summary>
    public class Tls12WebRequestCreate : IWebRequestCreate
    {
        /// <summary>
        /// Create the web request.
        /// </summary>
        /// <param name="uri"></param>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Returning new object each call")]
        public WebRequest Create(Uri uri)
        {
            return new Tls12WebRequest(uri);
        }
    }
}
