using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.Sql.Exceptions
{
	/// <summary>
	/// Exception that is thrown when a package is encrypted with server storage.
	/// This will not work in background process.
	/// </summary>
	[Serializable]
	public sealed class PackageProtectedWithServerStorageException : Exception
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="PackageProtectedWithServerStorageException" /> class.
		/// </summary>
		public PackageProtectedWithServerStorageException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PackageProtectedWithServerStorageException" /> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		public PackageProtectedWithServerStorageException(string message) : base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PackageProtectedWithServerStorageException" /> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		/// <param name="exception">The exception.</param>
		public PackageProtectedWithServerStorageException(string message, Exception exception) : base(message, exception)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PackageProtectedWithServerStorageException" /> class.
		/// Constructor is needed for serialization when exception propagates from a remoting server to the client.
		/// </summary>
		/// <param name="info">The information.</param>
		/// <param name="context">The context.</param>
		private PackageProtectedWithServerStorageException(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}
}
