using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.SqlEditor.Options;

namespace GarbeNix.SqlEditor.SchemaHandling {
	/// <summary>
	/// The interface that defines a schema broker.
	/// </summary>
	public interface ISchemaBroker : IContainerResolver, System.Collections.Generic.IEnumerable<SchemaContainer> {

		/// <summary>
		/// Raised when completion data can be served, which may happen before or apart from the
		/// full schema load events.
		/// </summary>
		event EventHandler<EventArgs> CodeCompletionAvailable;
		/// <summary>
		/// Raised when a connection needs credentials the broker does not hold; handlers supply
		/// them through the event arguments.
		/// </summary>
		event EventHandler<CredentialNeededEventArgs> CredentialNeeded;
		event EventHandler<DefinitionsAvailableEvent> DefinitionsAvailable;
		event EventHandler<EventArgs> SchemaCached;
		event EventHandler<SchemaLoadedEvent> SchemaLoaded;
		event EventHandler<SchemaLoadingEvent> SchemaLoading;
		/// <summary>
		/// Raised whenever the Loading property changes, so listeners can update busy indicators
		/// without tracking load events themselves.
		/// </summary>
		event EventHandler<EventArgs> LoadingChanged;

		/// <summary>
		/// The completion settings the broker applies when it builds completion item lists.
		/// </summary>
		CodeCompletionOptions CompletionOptions { get; }
		bool Loading { get; }
		string PrimaryConnectionDetails { get; }
		/// <summary>
		/// The container loaded by LoadSchema; the primary name properties describe its server,
		/// database and connection.
		/// </summary>
		SchemaContainer PrimaryContainer { get; }
		string PrimaryDatabaseName { get; }
		string PrimaryServerName { get; }

		/// <summary>
		/// Clears the completion cache.
		/// </summary>
		/// 
		void ClearCompletionCache();

		/// <summary>
		/// Gets the items for the list type by using the SchemaBroker.
		/// </summary>
		/// <param name="listType">The list type.</param>
		/// <param name="forceNonQualified">
		/// if set to <c>true</c> the results will be non-qualified.
		/// </param>
		/// <returns>
		/// An enumeration of <see cref="ISqlCompletionItem"/>.
		/// </returns>
		/// 
		IEnumerable<ISqlCompletionItem> GetItemsFor(CodeCompletionListType listType, bool forceNonQualified = false);

		/// <summary>
		/// Gets a <see cref="SchemaContainer"/> for the provided connection details if one already exists.
		/// </summary>
		/// 
		/// <returns>The SchemaContainer</returns>
		/// <param name="connectionDetails">The connection details</param>
		SchemaContainer GetContainerForConnectionDetails(string connectionDetails);
		/// <summary>
		/// Looks up an existing container by server name alone, without a database.
		/// </summary>
		SchemaContainer GetContainerForServer(string server);
		/// <summary>
		/// Looks up an existing container by server and database together, for names that qualify
		/// both parts.
		/// </summary>
		SchemaContainer GetContainerForServerAndDatabase(string server, string database);

		/// <summary>
		/// Gets the data storage SysEntry that matches the identifier provided.
		/// </summary>
		/// <param name="identifier">The identifier.</param>
		/// <param name="server">The server.</param>
		/// <param name="database">The database.</param>
		/// <param name="isFromPrimaryContainer">if set to <c>true</c> if the entry is from the primary container.</param>
		/// <returns>
		/// A SysEntry.
		/// </returns>
		[SuppressMessage("Microsoft.Design", "CA1021:AvoidOutParameters", MessageId = "0#", Justification = "Is correct.")]
		[SuppressMessage("Microsoft.Design", "CA1021:AvoidOutParameters", MessageId = "1#", Justification = "Is correct.")]
		[SuppressMessage("Microsoft.Design", "CA1021:AvoidOutParameters", MessageId = "2#", Justification = "Is correct.")]
		SysEntry GetDataStorageSysEntryForIdentifier(string identifier, out string server, out string database, out bool isFromPrimaryContainer);

		/// <summary>
		/// Gets the type entry (TableType or Type) that matches the specified identifier.
		/// </summary>
		/// <param name="identifier">The identifier.</param>
		/// <returns>
		/// A SysEntry.
		/// </returns>
		SysEntry GetTypeEntryForIdentifier(string identifier);

		/// <summary>
		/// Gets the entries that match the identifier provided.
		/// </summary>
		/// <param name="identifier">The identifier.</param>
		/// <returns>
		/// An enumeration of SysEntries.
		/// </returns>
		IEnumerable<SysEntry> GetEntryListForIdentifier(string identifier);

		/// <summary>
		/// Gets the entries that match the identifier provided.
		/// </summary>
		/// <param name="identifier">The identifier.</param>
		/// <param name="server">The server.</param>
		/// <param name="database">The database.</param>
		/// <param name="isFromPrimaryContainer">if set to <c>true</c> if the entry is from the primary container.</param>
		/// <returns>
		/// An enumeration of SysEntries.
		/// </returns>
		[SuppressMessage("Microsoft.Design", "CA1021:AvoidOutParameters", MessageId = "0#", Justification = "Is correct.")]
		[SuppressMessage("Microsoft.Design", "CA1021:AvoidOutParameters", MessageId = "1#", Justification = "Is correct.")]
		[SuppressMessage("Microsoft.Design", "CA1021:AvoidOutParameters", MessageId = "2#", Justification = "Is correct.")]
		IEnumerable<SysEntry> GetEntryListForIdentifier(string identifier, out string server, out string database, out bool isFromPrimaryContainer);

		/// <summary>
		/// Gets the sys assembly that matches the identifier provided.
		/// </summary>
		/// <param name="identifier">The identifier.</param>
		/// <returns>
		/// A SysAssembly.
		/// </returns>
		SysAssembly GetSysAssemblyForIdentifier(string identifier);

		/// <summary>
		/// Gets the entry list for identifier as three part name.
		/// </summary>
		/// <param name="server">The server.</param>
		/// <param name="database">The database.</param>
		/// <param name="schema">The schema.</param>
		/// <param name="objectName">The object name.</param>
		/// <returns>
		/// An enumeration of SysEntries.
		/// </returns>
		IEnumerable<SysEntry> GetEntryListForIdentifier(string server, string database, string schema, string objectName);

		/// <summary>
		/// Gets the schema that matches the three part name provided.
		/// </summary>
		/// <param name="server">The server.</param>
		/// <param name="database">The database.</param>
		/// <param name="schema">The schema.</param>
		/// <returns>
		/// A SysSchema.
		/// </returns>
		SysSchema GetSchema(string server, string database, string schema);

		/// <summary>
		/// Gets the server that matches the server name provided.
		/// </summary>
		/// <param name="serverName">Name of the server.</param>
		/// <returns>
		/// A SysLinkedServer.
		/// </returns>
		SysLinkedServer GetServer(string serverName);

		/// <summary>
		/// Gets the database's server data source property.
		/// </summary>
		/// <param name="databaseName">Name of the database.</param>
		/// <returns>
		/// A string.
		/// </returns>
		string GetServerDataSourceForDatabase(string databaseName);

		/// <summary>
		/// Loads the schema for the provided details.  Will check if a container already exists with these connection details and reuse one if so.
		/// </summary>
		/// 
		/// <param name="connectionDetails">Connection details of the primary container</param>
		/// <param name="forceRefresh">Whether the schema container should force a refresh</param>
		/// 
		void LoadSchema(string connectionDetails, bool forceRefresh);

		/// <summary>
		/// Extends the schema coverage.
		/// </summary>
		/// <param name="linkedServerName">Name of the linked server.</param>
		/// <param name="databaseName">Name of the database.</param>
		/// <param name="onComplete">The action to run when the process is complete.</param>
		/// 
		void ExtendSchemaCoverage(string linkedServerName, string databaseName, Action onComplete);


		/// <summary>
		/// Refreshes the schema.
		/// </summary>
		///
		void RefreshSchema();

		/// <summary>
		/// Clears the schema
		/// </summary>
		/// 
		void ClearSchema();


	}
}
