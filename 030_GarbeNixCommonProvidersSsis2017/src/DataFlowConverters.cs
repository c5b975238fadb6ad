/*
 * Converts SSIS 2017 data-flow metadata (paths, components, their inputs, outputs, columns,
 * runtime connections and custom properties) into CarbonObject trees whose properties copy the
 * SSIS fields. Component is the main entry: it resolves the component's display name and version,
 * then nests Input, Output, RuntimeConnection and custom-property nodes built through
 * Helpers.CreateWithChildren, each keyed by its ID formatted with the invariant culture. Name and
 * version come from a static cache of registered pipeline components, built once when the class is
 * first used, with fallbacks to a custom property and a native ProgID lookup. Collection-valued
 * custom properties become child "Values" nodes, and a script component's SourceCode array is
 * split into file nodes of three values each.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Helper;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.Common.Collections.Generic;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace GarbeNix.Common.Providers.Ssis2017
{
	internal static class DataFlowConverters
	{
		/// <summary>
		/// Custom property read by GetComponentInfo when the component's class ID is not in the
		/// cache.
		/// </summary>
		private const string UserComponentTypeNamePropertyName = "UserComponentTypeName";
		/// <summary>
		/// Compared case-insensitively with the resolved component name to choose the
		/// script-component property converter.
		/// </summary>
		private const string ScriptComponentName			   = "Script Component";
		/// <summary>
		/// Only this custom property, and only on a script component, has its array value split
		/// into file triples.
		/// </summary>
		private const string SourceCodePropertyName			   = "SourceCode";
	#region Caches

		/// <summary>
		/// Built by the static initializer on first use of the class and never added to afterwards,
		/// so components registered later are not seen; if building it throws, every later use of
		/// the class fails with a TypeInitializationException.
		/// </summary>
		private static readonly Dictionary<string, ComponentInfo> ComponentInfos = PopulateComponents();

		private static Dictionary<string, ComponentInfo> PopulateComponents()
		{
			Application application = new Application();

			// The case-insensitive comparer applies to both lookups in GetComponentInfo, by class
			// ID and by user component type name.
			Dictionary<string, ComponentInfo> componentInfos = new Dictionary<string, ComponentInfo>( StringComparer.OrdinalIgnoreCase );

			// A new Application is created for this scan only and is used just to enumerate the
			// registered pipeline components.
			foreach ( PipelineComponentInfo pipelineInfo in application.PipelineComponentInfos.OfType<PipelineComponentInfo>() )
			{
				// Indexer assignment rather than Add, so a repeated ID overwrites the earlier
				// entry instead of throwing.
				componentInfos[pipelineInfo.ID] = ComponentInfo.Create( pipelineInfo );
			}

			return componentInfos;
		}


		/// <summary>
		/// Display name and version of a registered component; Version is an empty string when none
		/// could be found.
		/// </summary>
		private class ComponentInfo
		{
			/// <summary>
			/// Captures a trailing dot followed by digits, e.g. a creation name "Some.Component.5"
			/// yields name "Some.Component" and version "5".
			/// </summary>
			private const string UnmanagedVersionNumberRegex = @"\.(\d+)$";
			private const string AssemblyVersionRegex        = @"version=(\d+\.\d+\.\d+\.\d+)";

			public ComponentInfo( string name, string version )
			{
				Name    = name;
				Version = version;
			}

			public string Name { get; private set; }

			public string Version { get; private set; }

			/// <summary>
			/// Create ComponentInfo from the managed info
			/// </summary>
			public static ComponentInfo Create( IDTSName pipelineInfo )
			{
				// Check for unmanaged
				Match unmanagedMatch = Regex.Match( pipelineInfo.CreationName, UnmanagedVersionNumberRegex, RegexOptions.IgnoreCase );
				// Any creation name ending in a dot and digits is handled as unmanaged; every
				// other one is parsed as an assembly-qualified managed type name.
				if ( unmanagedMatch.Success )
				{
					// The pattern is anchored with $, so only the trailing version suffix is
					// removed and inner dots stay.
					string name    = Regex.Replace( pipelineInfo.CreationName, UnmanagedVersionNumberRegex, "", RegexOptions.IgnoreCase );
					string version = unmanagedMatch.Groups[1].Value;
					return new ComponentInfo( name, version );
				}
				// otherwise managed
				else
				{
					// A managed component is named by its display name; only when that is empty is
					// the first token of the assembly-qualified creation name used instead.
					string name    = !String.IsNullOrWhiteSpace( pipelineInfo.Name ) ? pipelineInfo.Name : pipelineInfo.CreationName.Split( new[] {',', ' '} ).FirstOrDefault( x => !String.IsNullOrWhiteSpace(x) ) ?? pipelineInfo.Name;
					// Yields an empty string when the creation name has no version= token.
					string version = ExtractManagedVersionNumber( pipelineInfo.CreationName );

					return new ComponentInfo( name, version );
				}
			}

			/// <summary>
			/// Never returns null: a blank name or a name without a version token both give an
			/// empty string.
			/// </summary>
			private static string ExtractManagedVersionNumber( string assemblyQualifiedName )
			{
				if ( String.IsNullOrWhiteSpace( assemblyQualifiedName ) )
					return String.Empty;

				Match match = Regex.Match( assemblyQualifiedName, AssemblyVersionRegex, RegexOptions.IgnoreCase );
				if ( !match.Success )
					return String.Empty;

				return match.Groups[1].Value;
			}
		}

	#endregion

		/// <summary>
		/// The node is keyed by the path ID; the start and end points are recorded only by their
		/// IDs, so a consumer links a path to its input and output by matching those IDs.
		/// </summary>
		public static ICarbonObject Path( IDTSPath100 path )
		{
			CarbonObject co = new CarbonObject( path.ID.ToString( CultureInfo.InvariantCulture ),
												path.GetType() );

			ICarbonPropertySet properties = co.Properties;

			properties.Set( "EndPointID",   path.EndPoint.ID );
			properties.Set( "Description",  path.Description );
			properties.Set( "ID",           path.ID );
			properties.Set( "Name",         path.Name );
			properties.Set( "StartPointID", path.StartPoint.ID );

			return co;
		}

		public static ICarbonObject Component( IDTSComponentMetaData100 component, IFilterProvider filterProvider )
		{
			// Resolved before anything else because both the converter choice and the node's type
			// name depend on it.
			var componentInfo = GetComponentInfo( component );

			// Both branches build the same CustomProperties node; they differ only in the
			// converter, which for a script component also splits SourceCode into files.
			ICarbonObject customProperties = ( componentInfo.Name.Equals( ScriptComponentName, StringComparison.OrdinalIgnoreCase ) ) 
				? Helpers.CreateWithChildren<IDTSCustomProperty100>( component.CustomPropertyCollection, "CustomProperties", CustomScriptComponentProperty, x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider )
				: Helpers.CreateWithChildren<IDTSCustomProperty100>( component.CustomPropertyCollection, "CustomProperties", CustomProperty, x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider );

			// Unlike the other nodes, whose type is the CLR type of the SSIS object, a component's
			// type name is its resolved display name.
			CarbonObject cObj = new CarbonObject( component.Name, componentInfo.Name );
			cObj.Add( customProperties );
			// Every child collection is keyed by ID formatted with the invariant culture, so keys
			// do not change with the current culture.
			cObj.Add( Helpers.CreateWithChildren<IDTSInput100>( component.InputCollection,             "Inputs",             x => Input( x, filterProvider ), x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );
			cObj.Add( Helpers.CreateWithChildren<IDTSOutput100>( component.OutputCollection,            "Outputs",            x => Output( x, filterProvider ), x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );
			cObj.Add( Helpers.CreateWithChildren<IDTSRuntimeConnection100>( component.RuntimeConnectionCollection, "RuntimeConnections", RuntimeConnection, x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );

			ICarbonPropertySet objProperties = cObj.Properties;

			objProperties.Set( "ComponentClassID",        component.ComponentClassID );
			objProperties.Set( "ContactInfo",             component.ContactInfo );
			objProperties.Set( "Description",             component.Description );
			objProperties.Set( "ID",                      component.ID );
			objProperties.Set( "IsDefaultLocale",         component.IsDefaultLocale );
			objProperties.Set( "LocaleID",                component.LocaleID );
			objProperties.Set( "UsesDispositions",        component.UsesDispositions );
			objProperties.Set( "ValidateExternalMetadata", component.ValidateExternalMetadata );
			objProperties.Set( "Version",                 component.Version );
			// Separate from Version above: this is the version parsed from the registered creation
			// name and is empty whenever a fallback supplied the name.
			objProperties.Set( "ComponentVersion",        componentInfo.Version );

			return cObj;
		}

		/// <summary>
		/// Tries, in order, the cache by class ID, the cache by the UserComponentTypeName property,
		/// that property's value itself with an empty version, and finally a ProgID lookup of the
		/// class ID.
		/// </summary>
		private static ComponentInfo GetComponentInfo( IDTSComponentMetaData100 component )
		{
			ComponentInfo info;
			if ( ComponentInfos.TryGetValue( component.ComponentClassID, out info ) )
				return info;

			// The property values are only populated on a new component,
			// so this returns an empty string on existing Data Flow Components.
			var userComponentTypeName = GetPropertyValue( component.CustomPropertyCollection, UserComponentTypeNamePropertyName, String.Empty );
			// The user type name is matched against the same cache, case-insensitively.
			if ( ComponentInfos.TryGetValue( userComponentTypeName, out info ) )
				return info;

			// A non-blank type name that is not registered still becomes the name, with no
			// version.
			if ( !String.IsNullOrWhiteSpace( userComponentTypeName ) )
				return new ComponentInfo( userComponentTypeName, String.Empty );

			// Otherwise we do a registry lookup, using the stone ages
			// method of PInvoking Ole32.dll, 
			return GetTypeNameFromClassId( component.ComponentClassID );
		}

		/// <summary>
		/// Takes the first custom property whose name equals propertyName exactly (case-sensitive)
		/// and converts its value with Convert.ChangeType under the invariant culture; the default
		/// is returned only when no such property exists, and a value that cannot be converted
		/// throws.
		/// </summary>
		private static T GetPropertyValue<T>( System.Collections.IEnumerable propertyCollection, string propertyName, T defaultValue ) where T : IConvertible
		{
			var myProperty = propertyCollection.OfType<IDTSCustomProperty100>()
											 	.FirstOrDefault( x => x.Name == propertyName );

			return ( myProperty != null ) 
				? (T) Convert.ChangeType( myProperty.Value, typeof( T ), CultureInfo.InvariantCulture ) 
				: defaultValue;
		}

		[STAThread]
		private static ComponentInfo GetTypeNameFromClassId( string componentClassId )
		{
			// The Guid constructor throws FormatException when the class ID is not in a GUID
			// format, and nothing here catches it.
			Guid componentGuid = new Guid( componentClassId );
			   
			string typeName;
			// A zero result is taken as success, and the returned ProgID becomes the component
			// name.
			if ( NativeMethods.ProgIDFromCLSID( ref componentGuid, out typeName ) == 0 )
				return new ComponentInfo( typeName, String.Empty );

			// On failure the raw class ID string serves as the name, so a component node is still
			// produced.
			return new ComponentInfo( componentClassId, String.Empty );
		}

		/// <summary>
		/// ConnectionManagerID is what ties this runtime connection to a connection manager defined
		/// outside the data flow.
		/// </summary>
		private static ICarbonObject RuntimeConnection( IDTSRuntimeConnection100 connection )
		{
			CarbonObject co = new CarbonObject( connection.Name, connection.GetType() );
			ICarbonPropertySet properties = co.Properties;

			properties.Set( "ConnectionManagerID", connection.ConnectionManagerID );
			properties.Set( "Description",         connection.Description );
			properties.Set( "ID",                  connection.ID );

			return co;
		}

		/// <summary>
		/// Builds the three child collections first and then the scalar properties; the row
		/// dispositions go through SetEnum with DTSRowDisposition while the other fields use Set.
		/// </summary>
		private static ICarbonObject Output( IDTSOutput100 output, IFilterProvider filterProvider )
		{
			CarbonObject co = new CarbonObject( output.Name, output.GetType() );
			co.Add( Helpers.CreateWithChildren<IDTSCustomProperty100>( output.CustomPropertyCollection,         "CustomProperties",         CustomProperty,           x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );
			co.Add( Helpers.CreateWithChildren<IDTSExternalMetadataColumn100>( output.ExternalMetadataColumnCollection, "ExternalMetadataColumns", x => MetadataColumn( x, filterProvider ), x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );
			co.Add( Helpers.CreateWithChildren<IDTSOutputColumn100>( output.OutputColumnCollection,           "OutputColumns",           x => OutputColumn( x, filterProvider ),  x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );

			ICarbonPropertySet properties = co.Properties;

			properties.Set( "Dangling",                          output.Dangling );
			properties.Set( "DeleteOutputOnPathDetached",        output.DeleteOutputOnPathDetached );
			properties.Set( "Description",                       output.Description );
			properties.Set( "ErrorOrTruncationOperation",        output.ErrorOrTruncationOperation );
			properties.SetEnum<DTSRowDisposition>( "ErrorRowDisposition", output.ErrorRowDisposition );
			properties.Set( "ExclusionGroup",                    output.ExclusionGroup );
			properties.Set( "HasSideEffects",                    output.HasSideEffects );
			properties.Set( "ID",                                output.ID );
			properties.Set( "IsErrorOut",                        output.IsErrorOut );
			// Refers to an input of the same component by its ID.
			properties.Set( "SynchronousInputID",                output.SynchronousInputID );
			properties.Set( "IsSorted",                          output.IsSorted );
			properties.SetEnum<DTSRowDisposition>( "TruncationRowDisposition", output.TruncationRowDisposition );

			return co;
		}

		/// <summary>
		/// Same layout as InputColumn, but every getter is read directly, so an exception from any
		/// one of them aborts the whole conversion.
		/// </summary>
		private static ICarbonObject OutputColumn( IDTSOutputColumn100 outputColumn, IFilterProvider filterProvider )
		{
			CarbonObject co = new CarbonObject( outputColumn.Name, outputColumn.GetType() );
			co.Add( Helpers.CreateWithChildren<IDTSCustomProperty100>( outputColumn.CustomPropertyCollection, "CustomProperties", CustomProperty, x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );

			ICarbonPropertySet properties = co.Properties;

			properties.Set( "CodePage",                          outputColumn.CodePage );
			properties.Set( "ComparisonFlags",                   outputColumn.ComparisonFlags );
			properties.SetEnum<DataType>( "DataType",                 outputColumn.DataType );
			properties.Set( "Description",                       outputColumn.Description );
			properties.Set( "ErrorOrTruncationOperation",        outputColumn.ErrorOrTruncationOperation );
			properties.SetEnum<DTSRowDisposition>( "ErrorRowDisposition", outputColumn.ErrorRowDisposition );
			properties.Set( "ExternalMetadataColumnID",          outputColumn.ExternalMetadataColumnID );
			properties.Set( "ID",                                outputColumn.ID );
			properties.Set( "Length",                            outputColumn.Length );
			// Input columns record the LineageID of the output column that feeds them, which is
			// how the two can be matched across a path.
			properties.Set( "LineageID",                         outputColumn.LineageID );
			properties.Set( "MappedColumnID",                    outputColumn.MappedColumnID );
			properties.Set( "Precision",                         outputColumn.Precision );
			properties.Set( "Scale",                             outputColumn.Scale );
			properties.Set( "SortKeyPosition",                   outputColumn.SortKeyPosition );
			properties.Set( "SpecialFlags",                      outputColumn.SpecialFlags );
			properties.SetEnum<DTSRowDisposition>( "TruncationRowDisposition", outputColumn.TruncationRowDisposition );

			return co;
		}

		/// <summary>
		/// Shared by Input and Output for their external metadata columns; it has no disposition or
		/// lineage fields.
		/// </summary>
		private static ICarbonObject MetadataColumn( IDTSExternalMetadataColumn100 metadataColumn, IFilterProvider filterProvider )
		{
			CarbonObject co = new CarbonObject( metadataColumn.Name, metadataColumn.GetType() );
			co.Add( Helpers.CreateWithChildren<IDTSCustomProperty100>( metadataColumn.CustomPropertyCollection, "CustomProperties", CustomProperty, x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );

			ICarbonPropertySet properties = co.Properties;

			properties.Set( "CodePage",                 metadataColumn.CodePage );
			properties.SetEnum<DataType>( "DataType",        metadataColumn.DataType );
			properties.Set( "Description",              metadataColumn.Description );
			properties.Set( "ID",                       metadataColumn.ID );
			properties.Set( "Length",                   metadataColumn.Length );
			properties.Set( "MappedColumnID",           metadataColumn.MappedColumnID );
			properties.Set( "Precision",                metadataColumn.Precision );
			properties.Set( "Scale",                    metadataColumn.Scale );

			return co;
		}

		/// <summary>
		/// Creates a carbon presentation of the given IDTSInput100.
		/// </summary>
		/// <param name="input">the object to carbonize</param>
		/// <returns>a carbon representation of the provided object</returns>
		private static ICarbonObject Input( IDTSInput100 input, IFilterProvider filterProvider )
		{
			CarbonObject co = new CarbonObject( input.Name, input.GetType() );
			co.Add( Helpers.CreateWithChildren<IDTSCustomProperty100>( input.CustomPropertyCollection,          "CustomProperties",         CustomProperty,   x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );
			co.Add( Helpers.CreateWithChildren<IDTSExternalMetadataColumn100>( input.ExternalMetadataColumnCollection,  "ExternalMetadataColumns",  x => MetadataColumn( x, filterProvider ),  x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );
			// Input columns go through InputColumn, which tolerates getters that throw.
			co.Add( Helpers.CreateWithChildren<IDTSInputColumn100>( input.InputColumnCollection,             "InputColumns",             x => InputColumn( x, filterProvider ),  x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );

			ICarbonPropertySet properties = co.Properties;

			properties.Set( "Dangling",                          input.Dangling );
			properties.Set( "Description",                       input.Description );
			properties.Set( "ErrorOrTruncationOperation",        input.ErrorOrTruncationOperation );
			properties.SetEnum<DTSRowDisposition>( "ErrorRowDisposition", input.ErrorRowDisposition );
			properties.Set( "HasSideEffects",                    input.HasSideEffects );
			properties.Set( "ID",                                input.ID );
			properties.Set( "SourceLocale",                      input.SourceLocale );
			properties.SetEnum<DTSRowDisposition>( "TruncationRowDisposition", input.TruncationRowDisposition );

			return co;
		}

		/// <summary>
		/// Every property is set inside Attempt, so a getter that throws drops only that property
		/// and the rest of the column is still recorded.
		/// </summary>
		private static ICarbonObject InputColumn( IDTSInputColumn100 inputColumn, IFilterProvider filterProvider )
		{
			CarbonObject co = new CarbonObject( inputColumn.Name, inputColumn.GetType() );
			co.Add( Helpers.CreateWithChildren<IDTSCustomProperty100>( inputColumn.CustomPropertyCollection, "CustomProperties", CustomProperty, x => x.ID.ToString( CultureInfo.InvariantCulture ), filterProvider ) );

			ICarbonPropertySet properties = co.Properties;

			// Each property has its own Attempt call; wrapping them together would lose all
			// properties after the first failure.
			Attempt( () => properties.Set( "CodePage",                          inputColumn.CodePage ) );
			Attempt( () => properties.Set( "ComparisonFlags",                   inputColumn.ComparisonFlags ) );
			Attempt( () => properties.SetEnum<DataType>   ( "DataType",              inputColumn.DataType ) );
			Attempt( () => properties.Set( "Description",                       inputColumn.Description ) );
			Attempt( () => properties.Set( "ErrorOrTruncationOperation",        inputColumn.ErrorOrTruncationOperation ) );
			Attempt( () => properties.SetEnum<DTSRowDisposition>  ( "ErrorRowDisposition",      inputColumn.ErrorRowDisposition ) );
			Attempt( () => properties.Set( "ExternalMetadataColumnID",          inputColumn.ExternalMetadataColumnID ) );
			Attempt( () => properties.Set( "ID",                                inputColumn.ID ) );
			Attempt( () => properties.Set( "Length",                            inputColumn.Length ) );
			Attempt( () => properties.Set( "LineageID",                         inputColumn.LineageID ) );
			Attempt( () => properties.Set( "MappedColumnID",                    inputColumn.MappedColumnID ) );
			Attempt( () => properties.Set( "Precision",                         inputColumn.Precision ) );
			Attempt( () => properties.Set( "Scale",                             inputColumn.Scale ) );
			Attempt( () => properties.Set( "SortKeyPosition",                   inputColumn.SortKeyPosition ) );
			Attempt( () => properties.SetEnum<DTSRowDisposition>  ( "TruncationRowDisposition", inputColumn.TruncationRowDisposition ) );
			Attempt( () => properties.SetEnum<DTSUsageType>      ( "UsageType",                 inputColumn.UsageType ) );
			

			return co;
		}

		/// <summary>
		/// Performs the specified action, capturing all non-fatal exceptions in the process.
		/// </summary>
		/// <param name="action">the action to invoke. If an exception occurs, that exception will be captured and ignored.</param>
		private static void Attempt( Action action )
		{
			// Used only by InputColumn, around the individual property reads.
			try
			{
				action.Invoke();
			}
			catch ( OutOfMemoryException )
			{
				// A bare throw rethrows with the original stack trace, so running out of memory
				// still stops the conversion instead of being ignored.
				throw;
			}
			catch ( Exception )
			{
				// no-op
			}
		}

		/// <summary>
		/// These two wrappers exist so HandleCustomProperty can be passed as a one-argument
		/// converter method group to CreateWithChildren.
		/// </summary>
		private static ICarbonObject CustomProperty( IDTSCustomProperty100 property )
		{
			return HandleCustomProperty( property, false );
		}

		private static ICarbonObject CustomScriptComponentProperty( IDTSCustomProperty100 property )
		{
			return HandleCustomProperty( property, true );
		}

		/// <summary>
		/// Records the property's metadata, then stores its value either as a single "Value" string
		/// or, for collection values, as a "Values" child node.
		/// </summary>
		private static ICarbonObject HandleCustomProperty( IDTSCustomProperty100 property, bool isForScriptComponent )
		{
			CarbonObject cObj = new CarbonObject( property.Name, property.GetType() );

			ICarbonPropertySet properties = cObj.Properties;

			properties.Set( "ContainsID",        property.ContainsID );
			properties.Set( "Description",       property.Description );
			properties.Set( "EncryptionRequired", property.EncryptionRequired );
			properties.SetEnum<DTSCustomPropertyExpressionType>( "ExpressionType", property.ExpressionType );
			properties.Set( "ID",                property.ID );
			properties.SetEnum<DTSPersistState>( "State",             property.State );
			properties.Set( "Description",       property.Description );

			object propertyValue = property.Value;

			// PropertyValue can be a single string, or an array of objects.
			var collectionValue = propertyValue as System.Collections.IEnumerable;
			// A string is itself IEnumerable (of chars), so it is excluded explicitly; otherwise
			// each character would become a separate value node.
			var isString        = propertyValue is string;

			if ( collectionValue != null && !isString )
			{
				// The type name is a plain string label, not a CLR type.
				var valuesNode = new CarbonObject( "Values", "Carbon.Virtual.Ssis.ValueCollection" );

				cObj.Add( valuesNode );

				// Only the SourceCode property of a script component is split into files; any
				// other collection takes the generic per-element branch.
				if ( isForScriptComponent && property.Name.Equals( SourceCodePropertyName, StringComparison.OrdinalIgnoreCase ) )
				{
					// Special Treatment for Script Components
					// Values are Name, Encoding, and Content in sets of 3,
					var values = new List<string>();
					// Null elements become empty strings so the name, encoding and content triples
					// stay aligned.
					foreach ( var arrayValue in collectionValue )
						values.Add( arrayValue != null ? arrayValue.ToString() : string.Empty );


					// The bound i < Count - 2 keeps i+2 in range; leftover values are dropped,
					// e.g. 7 values give files at 0 and 3 while value 6 is skipped, and an empty
					// list gives no iterations.
					for ( int i = 0; i < values.Count - 2; i += 3 )
					{
						var name     = values[i];
						var encoding = values[i+1];
						var content  = values[i+2];

						// Each file node is named after the first value of its triple.
						var fileObj             = new CarbonObject( name, "Carbon.Virtual.Ssis.File" );
						fileObj.Properties.Set( "Name",     name );
						fileObj.Properties.Set( "Encoding", encoding );
						fileObj.Properties.Set( "Content",  content );

						valuesNode.Add( fileObj );
					}
				}
				else
				{
					// Numbering starts at 1, so element nodes are named "Value 1", "Value 2" and
					// so on in enumeration order.
					var index = 1;
					foreach ( var arrayValue in collectionValue )
					{
						// Each element node reuses the ValueCollection type name; the element's
						// own CLR type is kept on its Value property instead.
						var arrayObj = new CarbonObject( "Value " + index, "Carbon.Virtual.Ssis.ValueCollection" );
						
						// Create a complex object for the various Values.
						// This way we get their type information
						if ( arrayValue != null )
							arrayObj.Properties.Set( new CarbonProperty( "Value", arrayValue.GetType(), arrayValue.ToString() ) );
						else
							arrayObj.Properties.Set( "Value", String.Empty );

						valuesNode.Add( arrayObj );
						index++;
					}
				}
			}
			else
			{
				// SSIS doesn't allow other types other than strings
				// for these CustomPropertyValues,
				// so we only call Value.ToString().
				properties.Set( "Value", propertyValue != null
											 ? propertyValue.ToString()
											 : string.Empty );
			}

			// The node holds either a Value property or a Values child, never both.
			return cObj;
		}
	}
}
