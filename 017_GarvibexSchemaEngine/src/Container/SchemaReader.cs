using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Events;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Events;
using System;
using System.Linq;

namespace Garvibex.SchemaEngine.Container
{
	/// <summary>
	/// Base for every source kind; subclasses supply the raw read and its ContainerType, and this
	/// class links members to the container, builds indexes and raises the read events.
	/// </summary>
	public abstract class SchemaReader
	{
		private readonly ContainerMode _mode;
		private readonly string _source;

		//==================================================================================
		public event EventHandler<SchemaReadProgressEvent> SchemaItemTypeReading;
		protected virtual void OnSchemaItemTypeReading(SchemaReadProgressEvent e)
		{
			SchemaItemTypeReading.Raise(this, e);
		}

		//==================================================================================
		public event EventHandler<SchemaReadCompleteEvent> SchemaReadComplete;
		public event EventHandler<SchemaReadCompleteEvent> DefinitionsAvailable;

		protected virtual void OnDefinitionsAvailable(SchemaReadCompleteEvent e)
		{
			DefinitionsAvailable.Raise(this, e);
		}

		//==================================================================================
		public event EventHandler<DatabaseConnectingEvent> ConnectingToDataSource;

		protected virtual void OnConnectingToDataSource(DatabaseConnectingEvent e)
		{
			ConnectingToDataSource.Raise(this, e);
		}

		//==================================================================================
		// Post processing is an opportunity to perform tasks that require the container to be fully populated.
		//==================================================================================
		public event EventHandler<PostProcessingEvent> PostProcessing;

		protected virtual void OnPostProcessing(PostProcessingEvent e)
		{
			PostProcessing.Raise(this, e);
		}

		//==================================================================================
		protected ContainerMode Mode => _mode;

		//==================================================================================
		internal SchemaReader(string source, ContainerMode mode)
		{
			this._mode = mode;
			this._source = source;
		}

		//==================================================================================
		/// <summary>
		/// Database sources which support lazy loading default to true unless inhibited by the caller. 
		/// </summary>
		public bool InhibitLazyLoading { get; set; }

		//==================================================================================
		internal abstract SchemaContainer ReadObjectsTypeSpecific();

		//==================================================================================
		protected virtual void DependencyScan(SchemaContainer container, ComparisonOptions options) { }

		//==================================================================================
		public SchemaContainer ReadObjects()
		{
			// Default options; the caller cannot see any changes the read makes to them.
			return ReadObjects(new ComparisonOptions());
		}

		//==================================================================================
		public SchemaContainer ReadObjects(ComparisonOptions options)
		{
			// The collation may override the case-sensitivity setting in options unless the caller
			// asks to keep it.
			return ReadObjects(options, false);
		}

		//==================================================================================
		public SchemaContainer ReadObjects(ComparisonOptions options, bool useSpecifiedCaseSensitivity)
		{
			if (options == null)
			{
				throw new ArgumentNullException(nameof(options));
			}
			// Members come back from the subclass without a back-reference, so each one is pointed
			// at its container before indexing or dependency scanning uses it.
			SchemaContainer container = ReadObjectsTypeSpecific();

			foreach (var containerMember in container)
			{
				containerMember.Container = container;
			}

			// This next statement will overwrite the previous user selection if the database is nominally insensitive.  The person running things might not know about a collation
			// which has been accidentally or deliberately set up to nominally use case insensitivity but in point of fact it is still case sensitive
			// EG SQL_Latin1_General_CP850_BIN is binary but not denoted as being binary.  
			bool insensitive = !string.IsNullOrEmpty(container.DefaultCollation) && container.DefaultCollation.IndexOf("_CI_", StringComparison.OrdinalIgnoreCase) < 0 && !useSpecifiedCaseSensitivity;
			options.UseCaseSensitiveMatching |= insensitive;
			// Indexes must exist before the dependency scan below, which runs against the fully
			// linked, indexed container.
			container.CreateIndexes(this.Type == ContainerType.DatabaseDirect);

			//==================================================================================
			// dependency refers to dependency map values which get into a broad use state, not the read state where we check these guys.   
			// if this operation is made earl7ier the synt of the sp e.g. will be messed up by blob removals which kill the ents used by the
			// dependency scanner.   Beware.
			//==================================================================================
			if (this.Mode == ContainerMode.Comparison)
			{
				// Only comparison mode pays for dependency scanning; navigation and empty modes
				// skip it, so their containers carry no executable dependency indexes.
				DependencyScan(container, options);
				container.AddExecutableDependencyIndexes();
			}

			//=================================================================================
			var schemaRead = new SchemaReadCompleteEvent(container.Count, container);
			// SchemaReadComplete fires in every mode, after indexing and any dependency work, so
			// handlers see the finished container.
			this.SchemaReadComplete.Raise(this, schemaRead);

			// Navigation modes only browse, so DefinitionsAvailable is withheld from them; every
			// other mode receives the same event object as SchemaReadComplete.
			if (this.Mode != ContainerMode.Navigation && this.Mode != ContainerMode.DatabaseNavigation && this.Mode != ContainerMode.StorageObjectNavigation)
			{
				OnDefinitionsAvailable(schemaRead);
			}

			return container;
		}

		//==============================================================================
		public string Source => _source;

		//==============================================================================
		public object Tag { get; set; }
		//==============================================================================

		//=================================================================================		
		protected abstract ContainerType Type { get; }
	}
}
