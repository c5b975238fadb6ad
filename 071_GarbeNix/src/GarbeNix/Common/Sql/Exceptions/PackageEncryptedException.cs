using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.Sql.Exceptions
{
	/// <summary>
	/// Exception that is thrown when a package is encrypted. This will not work in background process.
	/// <para />
	/// Use Decrypt before attempting to execute the package.
	/// </summary>
	[Serializable]
	public sealed class PackageEncryptedException : Exception
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="PackageEncryptedException" /> class.
		/// </summary>
		public PackageEncryptedException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PackageEncryptedException" /> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		public PackageEncryptedException(string message) : base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PackageEncryptedException" /> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		/// <param name="exception">The exception.</param>
		public PackageEncryptedException(string message, Exception exception) : base(message, exception)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PackageEncryptedException" /> class.
		/// Constructor is needed for serialization when exception propagates from a remoting server to the client.
		/// </summary>
		/// <param name="info">The information.</param>
		/// <param name="context">The context.</param>
		private PackageEncryptedException(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}
}
