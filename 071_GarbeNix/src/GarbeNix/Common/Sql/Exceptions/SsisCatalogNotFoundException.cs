using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.Sql.Exceptions
{
	/// <summary>
	/// Exception that is thrown when an SsisCatalog that is being asked for could not be found.
	/// </summary>
	[Serializable]
	public sealed class SsisCatalogNotFoundException : Exception
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="SsisCatalogNotFoundException" /> class.
		/// </summary>
		public SsisCatalogNotFoundException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsisCatalogNotFoundException" /> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		public SsisCatalogNotFoundException(string message) : base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsisCatalogNotFoundException" /> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		/// <param name="exception">The exception.</param>
		public SsisCatalogNotFoundException(string message, Exception exception) : base(message, exception)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsisCatalogNotFoundException" /> class.
		/// Constructor is needed for serialization when exception propagates from a remoting server to the client.
		/// </summary>
		/// <param name="info">The information.</param>
		/// <param name="context">The context.</param>
		private SsisCatalogNotFoundException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
