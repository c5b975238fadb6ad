/*
 * Copies the settings and child collections of an Analysis Services AMO Trace into a carbon
 * object, and also lists the trace's child collections as dynamic nodes for browsing. Read checks
 * the target and then runs one small reader per property or collection, handing each to Extract as
 * a lambda. It returns the same carbon object it was given. Scalar readers pass a deferred getter
 * and the filter provider to ProviderExtractBase.CreateProperty. The Annotations and Events
 * readers instead use CreateObject with the matching collection's Read method, and forward the
 * reporter and reference resolver so nested extraction can continue. ReadDynamicNodes repeats this
 * pattern for the two collections, gathering nodes into one shared list.
 */
namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	using Microsoft.AnalysisServices;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Linq;
	using System.Globalization;
	
	/// <summary>
	/// Generated extractor for the AMO Trace type. It adds no state and has only static members, so
	/// every call works purely on the arguments it receives.
	/// </summary>
	[ GeneratedCode( "GarbeNix.CodeGen", "1.0.0.0" ) ]
	public class AmoTrace
		: AmoExtractBase
	{
		/// <summary>
		/// Fills carbonObject in place and returns that same instance, so callers can chain on the
		/// result. Each property lands under a fixed name such as "Audit" or "LogFileSize".
		/// </summary>
		public static ICarbonObject Read( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						, IProgressReporter reporter, IReferenceResolver referenceResolver
						, int itemIndex, int itemsCount
						)
		{
			// This check must come before the log call below, because building that message reads
			// carbonObject.ObjectName.
			if ( carbonObject == null )
				throw new ArgumentNullException( "carbonObject" );
			// A missing parent gives an empty prefix. For example, a parent "Db1" with object "T1"
			// logs "Db1.T1", while no parent logs ".T1".
			Logger.Info( string.Format( CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Trace", ( carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName ), carbonObject.ObjectName ) );

			// Every reader is wrapped in its own lambda, so Extract decides when and how each read
			// runs. Nested collections come first here, then the scalar properties in name order.
			Extract( () => ReadAnnotations( originalObject, carbonObject, filterProvider, reporter, referenceResolver ) );
			Extract( () => ReadAudit( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadAutoRestart( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadCreatedTimestamp( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadDescription( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadEvents( originalObject, carbonObject, filterProvider, reporter, referenceResolver ) );
			Extract( () => ReadFilter( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadID( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadIsLoaded( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadIsStarted( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadLastSchemaUpdate( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadLogFileAppend( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadLogFileName( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadLogFileRollover( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadLogFileSize( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadName( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadSiteID( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadStopTime( originalObject, carbonObject, filterProvider ) );
			Extract( () => ReadXEvent( originalObject, carbonObject, filterProvider ) );
			Logger.Info( string.Format( CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName ) );
			return carbonObject;
		}

		/// <summary>
		/// Delegates the whole Annotations collection to AmoAnnotationCollection.Read, so nested
		/// annotation objects hang under a child named "Annotations".
		/// </summary>
		private static void ReadAnnotations( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						, IProgressReporter reporter, IReferenceResolver referenceResolver
						)
		{
			// The collection is fetched through a lambda rather than read eagerly, leaving
			// CreateObject to control when Annotations is touched.
			ProviderExtractBase.CreateObject<AnnotationCollection>( carbonObject, "Annotations"
						, () => originalObject.Annotations
						, AmoAnnotationCollection.Read
						, filterProvider, reporter, referenceResolver );
		}

		private static void ReadAudit( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			// Boolean flags are stored as bool properties. Audit, AutoRestart, IsLoaded,
			// IsStarted, LogFileAppend and LogFileRollover follow this same shape.
			ProviderExtractBase.CreateProperty<bool>( carbonObject, "Audit"
						, () => originalObject.Audit
						, filterProvider );
		}

		private static void ReadAutoRestart( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<bool>( carbonObject, "AutoRestart"
						, () => originalObject.AutoRestart
						, filterProvider );
		}

		private static void ReadCreatedTimestamp( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			// Timestamps keep their DateTime type rather than being formatted as text.
			// CreatedTimestamp, LastSchemaUpdate and StopTime all work this way.
			ProviderExtractBase.CreateProperty<DateTime>( carbonObject, "CreatedTimestamp"
						, () => originalObject.CreatedTimestamp
						, filterProvider );
		}

		private static void ReadDescription( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<string>( carbonObject, "Description"
						, () => originalObject.Description
						, filterProvider );
		}

		/// <summary>
		/// Same shape as ReadAnnotations, but the trace's events go to AmoTraceEventCollection.Read
		/// and appear under "Events".
		/// </summary>
		private static void ReadEvents( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						, IProgressReporter reporter, IReferenceResolver referenceResolver
						)
		{
			ProviderExtractBase.CreateObject<TraceEventCollection>( carbonObject, "Events"
						, () => originalObject.Events
						, AmoTraceEventCollection.Read
						, filterProvider, reporter, referenceResolver );
		}

		private static void ReadFilter( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			// Filter is not copied as an object. Its ToString text is stored instead, and that
			// conversion happens only when CreateProperty invokes the getter.
			ProviderExtractBase.CreateProperty<string>( carbonObject, "Filter"
						, () => originalObject.Filter.ToString()
						, filterProvider );
		}

		private static void ReadID( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<string>( carbonObject, "ID"
						, () => originalObject.ID
						, filterProvider );
		}

		private static void ReadIsLoaded( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<bool>( carbonObject, "IsLoaded"
						, () => originalObject.IsLoaded
						, filterProvider );
		}

		private static void ReadIsStarted( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<bool>( carbonObject, "IsStarted"
						, () => originalObject.IsStarted
						, filterProvider );
		}

		private static void ReadLastSchemaUpdate( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<DateTime>( carbonObject, "LastSchemaUpdate"
						, () => originalObject.LastSchemaUpdate
						, filterProvider );
		}

		private static void ReadLogFileAppend( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<bool>( carbonObject, "LogFileAppend"
						, () => originalObject.LogFileAppend
						, filterProvider );
		}

		private static void ReadLogFileName( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<string>( carbonObject, "LogFileName"
						, () => originalObject.LogFileName
						, filterProvider );
		}

		private static void ReadLogFileRollover( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<bool>( carbonObject, "LogFileRollover"
						, () => originalObject.LogFileRollover
						, filterProvider );
		}

		private static void ReadLogFileSize( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			// LogFileSize is read as a long, so sizes beyond the int range are kept whole.
			ProviderExtractBase.CreateProperty<long>( carbonObject, "LogFileSize"
						, () => originalObject.LogFileSize
						, filterProvider );
		}

		private static void ReadName( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<string>( carbonObject, "Name"
						, () => originalObject.Name
						, filterProvider );
		}

		private static void ReadSiteID( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<string>( carbonObject, "SiteID"
						, () => originalObject.SiteID
						, filterProvider );
		}

		private static void ReadStopTime( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			ProviderExtractBase.CreateProperty<DateTime>( carbonObject, "StopTime"
						, () => originalObject.StopTime
						, filterProvider );
		}

		private static void ReadXEvent( Trace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider
						)
		{
			// XEvent is flattened to text in the same way as Filter, through ToString inside the
			// getter.
			ProviderExtractBase.CreateProperty<string>( carbonObject, "XEvent"
						, () => originalObject.XEvent.ToString()
						, filterProvider );
		}


		/// <summary>
		/// Builds the browsable child nodes of one trace: Events first, then Annotations. The
		/// result is a fresh list, returned even when no node was added.
		/// </summary>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes( Trace originalObject, DynamicCarbonObjectNode parent
						, ISet<string> excludedTypeNames
						)
		{
			bool extractActive = true;
			// One list is shared by both Browse helpers, so each appends into it and the final
			// order follows the order of the calls below.
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			// Takes the object name from parent, so parent must be non-null here.
			Logger.Info( string.Format( CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Trace", parent.ObjectName ) );

			if ( !extractActive )
				return nodes;

			// Each helper runs through Extract separately, just as the property readers do in
			// Read.
			Extract( () => BrowseEvents( originalObject, parent, excludedTypeNames, nodes ) );
			Extract( () => BrowseAnnotations( originalObject, parent, excludedTypeNames, nodes ) );
			Logger.Info( string.Format( CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName ) );
			return nodes;
		}

		/// <summary>
		/// Adds the "Events" node. The exclusion set and AmoTraceEventCollection.ReadDynamicNodes
		/// are passed on so AddDynamicNode can consult the set and expand the node further.
		/// </summary>
		private static void BrowseEvents( Trace originalObject, DynamicCarbonObjectNode parent
						, ISet<string> excludedTypeNames
						, IList<DynamicCarbonObjectNode> nodes
						)

		{
			// Like the property readers, the collection is supplied lazily through a lambda.
			AddDynamicNode<TraceEventCollection>( parent, nodes, "Events"
					, () => originalObject.Events
					, excludedTypeNames
					, AmoTraceEventCollection.ReadDynamicNodes
					);
		}

		/// <summary>
		/// Counterpart of BrowseEvents for the "Annotations" collection, using
		/// AmoAnnotationCollection.ReadDynamicNodes for deeper levels.
		/// </summary>
		private static void BrowseAnnotations( Trace originalObject, DynamicCarbonObjectNode parent
						, ISet<string> excludedTypeNames
						, IList<DynamicCarbonObjectNode> nodes
						)

		{
			AddDynamicNode<AnnotationCollection>( parent, nodes, "Annotations"
					, () => originalObject.Annotations
					, excludedTypeNames
					, AmoAnnotationCollection.ReadDynamicNodes
					);
		}

	}
}
