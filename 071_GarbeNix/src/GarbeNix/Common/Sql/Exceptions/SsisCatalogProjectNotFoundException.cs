using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.Sql.Exceptions
{
	/// <summary>
	/// Exception that is thrown when an SsisProject that is being asked for could not be found.
	/// </summary>
	[Serializable]
	public sealed class SsisCatalogProjectNotFoundException : Exception
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="SsisCatalogProjectNotFoundException" /> class.
		/// </summary>
		public SsisCatalogProjectNotFoundException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsisCatalogProjectNotFoundException" /> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		public SsisCatalogProjectNotFoundException(string message) : base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsisCatalogProjectNotFoundException" /> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		/// <param name="exception">The exception.</param>
		public SsisCatalogProjectNotFoundException(string message, Exception exception) : base(message, exception)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsisCatalogProjectNotFoundException" /> class.
		/// Constructor is needed for serialization when exception propagates from a remoting server to the client.
		/// </summary>
		/// <param name="info">The information.</param>
		/// <param name="context">The context.</param>
		private SsisCatalogProjectNotFoundException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
