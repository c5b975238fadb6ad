using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using GarbeNix.Common.Rest;
using WebRequestMethod = GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
  /// <remarks>
  /// Created 07-12-2013
  /// </remarks>
  public class RestRequest : IRestRequest
  {
    /// <summary>
    /// Gets or sets the name of the user.
    /// </summary>
    /// <value>
    /// The name of the user.
    /// </value>
    /// <remarks>
    /// Created 07-12-2013
    /// </remarks>
    public string UserName { get; set; }


    /// <summary>
    /// Gets or sets the password.
    /// </summary>
    /// <value>
    /// The password.
    /// </value>
    /// <remarks>
    /// Created 07-12-2013
    /// </remarks>
    public string Password { get; set; }

    /// <summary>
    /// Gets or sets the proxy.
    /// </summary>
    /// <value>The proxy.</value>
    public IWebProxy Proxy { get; set; }
    
    /// <summary>
    /// Gets or sets a value indicating whether [use base64 authentication header].
    /// </summary>
    /// <value>
    /// <c>true</c> if [use base64 authentication header]; otherwise, <c>false</c>.
    /// </value>
    /// <remarks>
    /// Created: 09-14-2014
    /// </remarks>
    public bool UseBase64AuthenticationHeader { get; set; }

      /// <summary>
      /// Initializes a new instance of the <see cref="RestRequest"/> class.
      /// </summary>
      public RestRequest()
      {
        // Headers starts empty because GetApiWebRequestStream enumerates it without a null check.
        Headers = new List<Header>();
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="RestRequest"/> class.
      /// </summary>
      /// <param name="proxy">The proxy.</param>
      public RestRequest(IWebProxy proxy)
      {
        Proxy = proxy;
        Headers = new List<Header>();
      }

      /// <summary>
      /// Gets from Api from web request string.
      /// </summary>
      /// <remarks>
      /// Created 07-12-2013
      /// </remarks>
      public string GetApiWebRequestString(WebRequestMethod method, string url, string postData, string contentType)
      {
        System.IO.StreamReader requestReader = null;
        var results = string.Empty;

        try
        {
          requestReader = GetApiWebRequestStream(method, url, postData, contentType);

          // The whole response body is read into memory in one piece.
          results = requestReader.ReadToEnd();
        }
        finally
        {
          // The reader is closed even when reading fails, which also closes the underlying
          // response stream.
          if (requestReader != null)
            requestReader.Close();
  
        }

        return results;
      }

      public List<Header> Headers { get; set; }

      /// <summary>
      /// Gets or sets the execution timeout.
      /// </summary>
      /// <value>
      /// The execution timeout.
      /// </value>
      public int ExecutionTimeout { get; set; }

      /// <summary>
      /// Gets from API web request stream.
      /// </summary>
      /// <remarks>
      /// Created 07-12-2013
      /// </remarks>
      private System.IO.StreamReader GetApiWebRequestStream(WebRequestMethod method, string url, string postData, string contentType)
      {
        // Create Web Request
        var webRequest = WebRequest.Create(url);
        // The enum name is uppercased to form the HTTP verb, so for example Get becomes "GET".
        webRequest.Method = method.ToString().ToUpperInvariant();
        if (!string.IsNullOrEmpty(contentType))
          webRequest.ContentType = contentType;

        // Explicit credentials are used only when both a user name and a password are set;
        // otherwise the process's default Windows credentials are sent.
        if (!string.IsNullOrEmpty(UserName) && !string.IsNullOrEmpty(Password))
        {
          // This sends the Basic header on the first request instead of waiting for a challenge.
          // ASCII encoding turns non-ASCII characters in the name or password into "?".
          if (UseBase64AuthenticationHeader)
            webRequest.Headers.Add("Authorization",
              string.Format("Basic {0}",
                Convert.ToBase64String(Encoding.ASCII.GetBytes(string.Format("{0}:{1}", UserName, Password)))));
          else
            webRequest.Credentials = new NetworkCredential(UserName, Password);

        }
        else
          webRequest.Credentials = CredentialCache.DefaultCredentials;

        //Set the header (just looks at exceptions)
        var httpWebRequest = webRequest as HttpWebRequest;
        if (httpWebRequest != null)
        {
          httpWebRequest.AllowWriteStreamBuffering = true;
          httpWebRequest.ServicePoint.Expect100Continue = false;
          // ExecutionTimeout is in seconds; zero or a negative value means no timeout (-1). For
          // example, 30 gives 30000 milliseconds.
          httpWebRequest.Timeout = ExecutionTimeout > 0 ? ExecutionTimeout * 1000 : -1;
          httpWebRequest.ReadWriteTimeout = ExecutionTimeout > 0 ? ExecutionTimeout * 1000 : -1;

          foreach (var header in Headers)
          {
            // Restricted headers must be set through their typed properties; adding them through
            // Headers.Add throws.
            if (!SetProtocolHeader(header, httpWebRequest))
            {
              webRequest.Headers.Add(header.Name, header.Value);
            }

          }
              
        }

        // This also applies the timeout when the request is not an HttpWebRequest.
        webRequest.Timeout = ExecutionTimeout > 0 ? ExecutionTimeout * 1000 : -1;
        webRequest.PreAuthenticate = true;

        if (Proxy != null)
        {
          webRequest.Proxy = Proxy;
        }

        if (!string.IsNullOrEmpty(postData))
        {
          // Set content type
          if (string.IsNullOrEmpty(webRequest.ContentType))
            webRequest.ContentType = "application/json";

          // Add PostData
          var data = Encoding.UTF8.GetBytes(postData);

          // ContentLength is the UTF-8 byte count, not the character count, and it must be set
          // before the request stream is opened.
          webRequest.ContentLength = data.Length;

          // Send request
          var newStream = webRequest.GetRequestStream();
          newStream.Write(data, 0, data.Length);
          newStream.Close();
        }

        // Get Response
        var responseStream = webRequest.GetResponse().GetResponseStream();
        // The caller owns the reader and must close it to release the connection.
        return new System.IO.StreamReader(responseStream);
      }

      private bool SetProtocolHeader(Header header, HttpWebRequest webRequest)
      {
        // Names are matched case-insensitively, and the canonical spelling is returned for the
        // switch below.
        var isProtocolHeader = (new List<string>
                                  {
                                    "Accept",
                                    "Connection",
                                    "Content-Length",
                                    "Content-Type",
                                    "Expect",
                                    "Date",
                                    "Host",
                                    "If-Modified-Since",
                                    "Range",
                                    "Referer",
                                    "Transfer-Encoding",
                                    "User-Agent",
                                  }).FirstOrDefault(x => String.Compare(x, header.Name, StringComparison.InvariantCultureIgnoreCase) == 0);

        if (isProtocolHeader == null)
          return false;

        switch (isProtocolHeader)
        {
          case "Accept":
            webRequest.Accept = header.Value;
            break;
          case "Connection":
            webRequest.Connection = header.Value;
            break;
          case "Content-Length":
            // A value that is not numeric or not a date throws here, which fails the whole
            // request.
            webRequest.ContentLength = Convert.ToInt64(header.Value);
            break;
          case "Content-Type":
            webRequest.ContentType = header.Value;
            break;
          case "Expect":
            webRequest.Expect = header.Value;
            break;
          case "Date":
            webRequest.Date = Convert.ToDateTime(header.Value);
            break;
          case "Host":
            webRequest.Host = header.Value;
            break;
          case "If-Modified-Since":
            webRequest.IfModifiedSince = Convert.ToDateTime(header.Value);
            break;
          // HttpWebRequest takes a range only through AddRange, one call for each range of
          // unit=from-to; a range with no start is a suffix of that many units.
          case "Range":
            var unitAndRanges = header.Value.Split('=');
            foreach (var range in unitAndRanges[1].Split(','))
            {
              var bounds = range.Trim().Split('-');
              if (bounds[0].Length == 0)
                webRequest.AddRange(unitAndRanges[0].Trim(), -Convert.ToInt64(bounds[1]));
              else if (bounds[1].Length == 0)
                webRequest.AddRange(unitAndRanges[0].Trim(), Convert.ToInt64(bounds[0]));
              else
                webRequest.AddRange(unitAndRanges[0].Trim(), Convert.ToInt64(bounds[0]), Convert.ToInt64(bounds[1]));
            }
            break;
          case "Referer":
            webRequest.Referer = header.Value;
            break;
          case "Transfer-Encoding":
            webRequest.TransferEncoding = header.Value;
            break;
          case "User-Agent":
            webRequest.UserAgent = header.Value;
            break;
          default:
            return false;
        }

        return true;
      }

    }
}
