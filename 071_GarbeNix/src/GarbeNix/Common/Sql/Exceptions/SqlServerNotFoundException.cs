using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.Sql.Exceptions
{
	/// <summary>
	/// This exception is thrown when SQL Server is not found on your machine.
	/// </summary>
	[Serializable]
	public class SqlServerNotFoundException : Exception
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="SqlServerNotFoundException"/> class.
		/// </summary>
		public SqlServerNotFoundException() : base()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SqlServerNotFoundException"/> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		public SqlServerNotFoundException(string message)
			: base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SqlServerNotFoundException"/> class.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		/// <param name="innerException">The exception that is the cause of the current exception, or a null reference if no inner exception is specified.</param>
		public SqlServerNotFoundException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SqlServerNotFoundException"/> class.
		/// </summary>
		/// <param name="info">The information.</param>
		/// <param name="context">The context.</param>
		protected SqlServerNotFoundException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
