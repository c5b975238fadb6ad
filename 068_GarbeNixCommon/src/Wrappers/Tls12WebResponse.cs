namespace GarbeNix.Common.Wrappers
{
	using System;
	using System.IO;
	using System.Net;
	using System.Runtime.Serialization;

	/// <summary>
	/// Wraps the IPWorksSSL response as just a wrapper for a web response
	/// </summary>
	[Serializable]
	public class Tls12WebResponse : WebResponse
	{
		/// <summary>
		/// Stores the response headers.
		/// </summary>
		private readonly WebHeaderCollection headers;

		/// <summary>
		/// Our request response object that we are wrapping
		/// </summary>
		private readonly Tls12WebRequest httpWrequest;

		/// <summary>
		/// The response content length.
		/// </summary>
		private long contentLength;

		/// <summary>
		/// The response content type.
		/// </summary>
		private string contentType;

		/// <summary>
		/// Initializes a new instance of the <see cref="Tls12WebResponse" /> class.
		/// </summary>
		/// <param name="client">The client.</param>
		/// <param name="request">The request to wrap.</param>
		/// <exception cref="System.ArgumentNullException">
		/// <paramref name="client" /> was null
		/// or
		/// <paramref name="request" /> was null
		/// </exception>
		public Tls12WebResponse(nsoftware.IPWorksSSL.Https client, Tls12WebRequest request)
		{
			if (client == null)
			{
				throw new ArgumentNullException("client");
			}

			if (request == null)
			{
				throw new ArgumentNullException("request");
			}

			this.headers = new WebHeaderCollection();
			// Response headers are copied at construction, so they reflect the component's state
			// right after the call.
			foreach (var header in client.ParsedHeaders)
			{
				this.headers.Add(header.Field, header.Value);
			}

			this.httpWrequest = request;
			this.contentType = this.headers["Content-Type"];
			// The length is the number of body bytes held, not the Content-Length header, and it
			// is fixed when the response is built.
			this.contentLength = this.httpWrequest.DownloadedData.Length;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Tls12WebResponse" /> class.
		/// </summary>
		/// <param name="serializationInfo">The serialization info.</param>
		/// <param name="streamingContext">The streaming context.</param>
		/// <exception cref="System.ArgumentNullException"><paramref name="serializationInfo" /> was null</exception>
		protected Tls12WebResponse(SerializationInfo serializationInfo, StreamingContext streamingContext)
			: base(serializationInfo, streamingContext)
		{
			if (serializationInfo == null)
			{
				throw new ArgumentNullException("serializationInfo");
			}

			// Only headers, length and type are restored; the request reference is not, so
			// GetResponseStream needs a response built from a request.
			this.headers = (WebHeaderCollection)serializationInfo.GetValue("Headers", typeof(WebHeaderCollection));
			this.contentLength = serializationInfo.GetInt64("ContentLength");
			this.contentType = serializationInfo.GetString("ContentType");
		}

		/// <summary>
		/// Gets or sets the content length of the response.
		/// </summary>
		/// <value>
		/// The length of the content.
		/// </value>
		public override long ContentLength
		{
			get { return this.contentLength; }
			set { this.contentLength = value; }
		}

		/// <summary>
		/// Gets or sets the content type of the response.
		/// </summary>
		/// <value>
		/// The type of the content.
		/// </value>
		public override string ContentType
		{
			get { return this.contentType; }
			set { this.contentType = value; }
		}

		/// <summary>
		/// Gets the headers associated with the response.
		/// </summary>
		/// <value>
		/// The headers.
		/// </value>
		public override WebHeaderCollection Headers
		{
			get { return this.headers; }
		}

		/// <summary>
		/// Gets the response stream.
		/// </summary>
		/// <returns>A Stream containing the response stream.</returns>
		public override Stream GetResponseStream()
		{
			// Each call returns a new stream over the same bytes, so the body can be read more
			// than once.
			return new MemoryStream(this.httpWrequest.DownloadedData);
		}

		/// <summary>
		/// When implemented in a derived class, populates the specified System.Runtime.Serialization.SerializationInfo
		/// with the data needed to serialize the target object.
		/// </summary>
		/// <param name="serializationInfo">The serialization info.</param>
		/// <param name="streamingContext">The streaming context.</param>
		/// <exception cref="System.ArgumentNullException"><paramref name="serializationInfo" /> was null</exception>
		protected override void GetObjectData(SerializationInfo serializationInfo, StreamingContext streamingContext)
		{
			if (serializationInfo == null)
			{
				throw new ArgumentNullException("serializationInfo");
			}

			serializationInfo.AddValue("Headers", this.headers, typeof(WebHeaderCollection));
			serializationInfo.AddValue("ContentLength", this.ContentLength);
			serializationInfo.AddValue("ContentType", this.ContentType);
			base.GetObjectData(serializationInfo, streamingContext);
		}
	}
}
