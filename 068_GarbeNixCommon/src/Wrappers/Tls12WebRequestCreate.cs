namespace GarbeNix.Common.Wrappers
{
	using System;
	using System.Net;

	/// <summary>
	/// Handling creation of Web Request
	/// </summary>
	public class Tls12WebRequestCreate : IWebRequestCreate
	{
		/// <summary>
		/// Creates the web request for IPWorksSSL
		/// </summary>
		/// <param name="uri">The URI.</param>
		/// <returns>The web request</returns>
		public WebRequest Create(Uri uri)
		{
			// Register this factory for a URI prefix so WebRequest.Create returns the
			// component-backed request.
			return new Tls12WebRequest(uri);
		}
	}
}
