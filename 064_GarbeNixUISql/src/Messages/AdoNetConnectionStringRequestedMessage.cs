namespace GarbeNix.UI.Sql.Messages
{
	using System;

	/// <summary>
	/// A message sent when an ADO.NET connection string is requested for a specific invariant name, for example to allow
	/// a user to enter value and return a connection string to a delegate.
	/// </summary>
	public sealed class AdoNetConnectionStringRequestedMessage
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AdoNetConnectionStringRequestedMessage" /> class.
		/// </summary>
		/// <param name="invariantName">Invariant name of the connection, e.g. System.Data.SqlClient</param>
		public AdoNetConnectionStringRequestedMessage(string invariantName)
		{
			this.InvariantName = invariantName;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoNetConnectionStringRequestedMessage" /> class.
		/// </summary>
		/// <param name="invariantName">Invariant name of the connection, e.g. System.Data.SqlClient</param>
		/// <param name="callback">
		/// A delegate to handle the result of the request.  This may be null, in that case you should register to a message asking for the response resulting from this request.
		/// </param>
		public AdoNetConnectionStringRequestedMessage(string invariantName, Action<string> callback)
			: this(invariantName)
		{
			this.Callback = callback;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoNetConnectionStringRequestedMessage" /> class.
		/// </summary>
		/// <param name="invariantName">Invariant name of the connection, e.g. System.Data.SqlClient</param>
		/// <param name="existingConnectionString">A connection string to include in the request</param>
		public AdoNetConnectionStringRequestedMessage(string invariantName, string existingConnectionString)
			: this(invariantName)
		{
			this.ExistingConnectionString = existingConnectionString;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoNetConnectionStringRequestedMessage" /> class.
		/// </summary>
		/// <param name="existingConnectionString">The existing connection string, initializes the object with the values in the connection string.</param>
		/// <param name="invariantName">Invariant name of the connection, e.g. System.Data.SqlClient</param>
		/// <param name="callback">
		/// A delegate to handle the result of the request.  This may be null, in that case you should register to a message asking for the response resulting from this request.
		/// </param>
		public AdoNetConnectionStringRequestedMessage(string invariantName, string existingConnectionString, Action<string> callback)
			: this(invariantName, existingConnectionString)
		{
			this.Callback = callback;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoNetConnectionStringRequestedMessage" /> class.
		/// </summary>
		/// <param name="sender">The sender of the request.</param>
		/// <param name="invariantName">Invariant name of the connection, e.g. System.Data.SqlClient</param>
		/// <param name="callback">
		/// A delegate to handle the result of the request.  This may be null, in that case you should register to a message asking for the response resulting from this request.
		/// </param>
		public AdoNetConnectionStringRequestedMessage(object sender, string invariantName, Action<string> callback)
			: this(invariantName, callback)
		{
			this.Sender = sender;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoNetConnectionStringRequestedMessage" /> class.
		/// </summary>
		/// <param name="sender">The sender of the request.</param>
		/// <param name="invariantName">Invariant name of the connection, e.g. System.Data.SqlClient</param>
		/// <param name="existingConnectionString">A connection string to include in the request</param>
		public AdoNetConnectionStringRequestedMessage(object sender, string invariantName, string existingConnectionString)
			: this(invariantName, existingConnectionString)
		{
			this.Sender = sender;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoNetConnectionStringRequestedMessage" /> class.
		/// </summary>
		/// <param name="sender">The sender of the request.</param>
		/// <param name="invariantName">Invariant name of the connection, e.g. System.Data.SqlClient</param>
		/// <param name="existingConnectionString">The existing connection string, initializes the object with the values in the connection string.</param>
		/// <param name="callback">
		/// A delegate to handle the result of the request.  This may be null, in that case you should register to a message asking for the response resulting from this request.
		/// </param>
		public AdoNetConnectionStringRequestedMessage(object sender, string invariantName, string existingConnectionString, Action<string> callback)
			: this(sender, invariantName, existingConnectionString)
		{
			this.Callback = callback;
		}

		/// <summary>
		/// Gets a delegate to handle the result of the request.  This may be null, in that case you should register to a message asking for the response resulting from this request.
		/// </summary>
		public Action<string> Callback { get; private set; }

		/// <summary>
		/// Gets the existing connection string, initializes the request with the values in the connection string.
		/// </summary>
		public string ExistingConnectionString { get; private set; }

		/// <summary>
		/// Gets the invariant name of connection.
		/// </summary>
		public string InvariantName { get; private set; }

		/// <summary>
		/// Gets the sender of the request.
		/// </summary>
		public object Sender { get; private set; }
	}
}
