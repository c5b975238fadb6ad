/*
 * Models a partition scheme and its ordered list of destination data spaces, read from a data
 * reader, compared with another scheme and scripted as CREATE or DROP statements. FromDataReader
 * consumes a run of consecutive rows: columns 0 to 4 describe the scheme, and columns 5 and 6
 * describe one destination per row. The run ends when column 1 changes. Comparison,
 * referenced-object lookup and script generation all turn the function and data space ids into
 * objects or names through Container, so Container must be set first.
 * SysPartitionSchemeDestination holds one destination row and sorts by DestinationID, which lets
 * two schemes' lists line up by position.
 */
#pragma warning disable 1591

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	using System;
	using System.Data;
	using System.Text;
	using System.Drawing;
	using System.Collections;
	using System.Collections.Generic;
	using Garvibex.SchemaEngine.Comparison;
	using Garvibex.SchemaEngine.Generation;
	using Garvibex.SchemaEngine.Configuration;
	using Garvibex.SchemaEngine.Enumerations;
	using System.Xml.Serialization;
	using GarbeNix.Common.Sql;
	
	/// <summary>
	/// Represents a SQL Server Partition Scheme
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public sealed class SysPartitionScheme : Garvibex.SchemaEngine.SchemaElements.SysEntry
	{
		#region Public Properties
		/// <summary>
		/// The name of the entry. All entries are required to have some form of name.
		/// </summary>
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}
		
		public int DataSpaceID
		{
			get
			{
				return _dataSpaceID;
			}
			set
			{
				_dataSpaceID = value;
			}
		}
		
		public Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType Type
		{
			get
			{
				return _type;
			}
			set
			{
				_type = value;
			}
		}
		
		public bool IsDefault
		{
			get
			{
				return _isDefault;
			}
			set
			{
				_isDefault = value;
			}
		}
		
		public int FunctionID
		{
			get
			{
				return _functionID;
			}
			set
			{
				_functionID = value;
			}
		}
		
		public List<SysPartitionSchemeDestination> PartitionSchemeDestinations
		{
			get
			{
				return _partitionSchemeDestinations;
			}
			set
			{
				_partitionSchemeDestinations = value;
			}
		}
		
		#endregion


		#region Private Members

        /// <summary>
        /// Starts as an empty string rather than null, so ObjectName, the presence check and
        /// scripts have a name to work with even before FromDataReader runs.
        /// </summary>
        private string _name = string.Empty;
        private int _dataSpaceID;
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType _type;
        private bool _isDefault;
        private int _functionID;
        /// <summary>
        /// Created up front so the copy constructor and FromDataReader can append straight away;
        /// the setter can still swap in another list.
        /// </summary>
        private List<SysPartitionSchemeDestination> _partitionSchemeDestinations = new List<SysPartitionSchemeDestination>();
        
		#endregion

		#region Public Members
		
		public SysPartitionScheme()
		{
		}
		
		/// <summary>
		/// Shares the source's Container reference but copies each destination into a new object,
		/// so sorting or editing this copy's list leaves the source's list untouched.
		/// </summary>
		public SysPartitionScheme(SysPartitionScheme SourceObject)
		{
			this.Container = SourceObject.Container;
			
			_name = SourceObject.Name;
			_dataSpaceID = SourceObject.DataSpaceID;
			_type = SourceObject.Type;
			_isDefault = SourceObject.IsDefault;
			_functionID = SourceObject.FunctionID;
			
			for(int x = 0; x < SourceObject.PartitionSchemeDestinations.Count; x++)
			{
			    _partitionSchemeDestinations.Add(new SysPartitionSchemeDestination(SourceObject.PartitionSchemeDestinations[x]));
			}
		}
		
		/// <summary>
		/// Fills the new object from the reader's current row and any following rows of the same
		/// scheme.
		/// </summary>
		private SysPartitionScheme(IDataReader DataReader)
		{
		    FromDataReader(DataReader);
		}

		/// <summary>
		/// Expects the reader to already sit on the first row of a scheme. Null scheme columns
		/// leave the field defaults in place. It returns true when the reader runs out of rows, and
		/// false when it stops on the first row of the next scheme, leaving that row unread. For
		/// example, with column 1 values 5, 5, 6 it takes both rows for 5, reads the 6 row, and
		/// returns false with the reader still on it.
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if(!dataReader.IsDBNull(0))	_name = dataReader.GetString(0);
			if(!dataReader.IsDBNull(1))	_dataSpaceID = dataReader.GetInt32(1);
			// Column 2 is read as a byte and cast straight to DataSpaceType.
			if(!dataReader.IsDBNull(2))	_type = (Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType)dataReader.GetByte(2);
			if(!dataReader.IsDBNull(3))	_isDefault = dataReader.GetBoolean(3);
			if(!dataReader.IsDBNull(4))	_functionID = dataReader.GetInt32(4);

            //L1 Subobject
            SysPartitionSchemeDestination entry = new SysPartitionSchemeDestination();
            // A row whose columns 5 and 6 are both null leaves IsValid false, so the scheme gets
            // no destination from that row.
            entry.FromDataReader(dataReader);
            if (entry.IsValid)
                _partitionSchemeDestinations.Add(entry);

            //For each L2 Subobject with the same parent
            int currentParentMajorId = dataReader.GetInt32(1);
            while (true)
            {
                // No further rows means this scheme was the last one; true tells the caller the
                // reader is exhausted.
                if (!dataReader.Read())
                    return true;

                // A different id marks the start of the next scheme; breaking here keeps that row
                // for the caller's next FromDataReader call.
                if (dataReader.GetInt32(1) != currentParentMajorId)
                    break;

                entry = new SysPartitionSchemeDestination();
                entry.FromDataReader(dataReader);
                if (entry.IsValid)
                    _partitionSchemeDestinations.Add(entry);
            }
            // False signals that the reader is positioned on an unread row belonging to another
            // scheme.
            return false;
		}
		
		/// <summary>
		/// A non-scheme entry returns false with null differenceFields. Otherwise Name is not
		/// compared; type, the default flag, the function and the destinations are.
		/// differenceFields is null whenever every compared field matches.
		/// </summary>
		public override Boolean IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if(!(entry is SysPartitionScheme))
			{
                differenceFields = null;
				return false;
			}
			
			SysPartitionScheme typedEntry = entry as SysPartitionScheme;
			List<SchemaDifferenceField> diffFields = null;
			Boolean same = true;
			
			if(this._type != typedEntry._type)
			{
				if(diffFields == null) diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField("Type","type",this._type.ToString(),typedEntry._type.ToString(),FieldDifferenceType.MainEntry));
                same = false;
			}
			// When IgnoreDataSpaceDefaultSelections is set, a difference in is_default never
			// counts.
			if(!(options.IgnoreDataSpaceDefaultSelections))
			{
				if(this._isDefault != typedEntry._isDefault)
				{
					if(diffFields == null) diffFields = new List<SchemaDifferenceField>();
					diffFields.Add(new SchemaDifferenceField("IsDefault","is_default",this._isDefault.ToString(),typedEntry._isDefault.ToString(),FieldDifferenceType.MainEntry));
				    same = false;
				}
			}
			// Functions are matched by the name each side's Container resolves, not by raw id.
			// Schemes in two databases whose same-named functions have different ids therefore
			// still compare equal.
			string LocalClassName = this.Container.GetClassedObjectName(DatabaseObjectClass.PartitionFunction, _functionID);
			string RemoteClassName = typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.PartitionFunction, typedEntry._functionID);
			if(!ComparisonHelper.CompareString(LocalClassName, RemoteClassName, options.UseCaseSensitiveMatching))
			{
				if(diffFields == null) diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField("FunctionID", "function_id", LocalClassName, RemoteClassName, FieldDifferenceType.MainEntry));
			    same = false;
			}
			// Differing counts record a single SubEntryCount difference and skip the
			// per-destination checks entirely.
			if(this._partitionSchemeDestinations.Count != typedEntry._partitionSchemeDestinations.Count)
			{
				if(diffFields == null) diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField("Destination Count", "Destination Count", this._partitionSchemeDestinations.Count.ToString(), typedEntry._partitionSchemeDestinations.Count.ToString(), FieldDifferenceType.SubEntryCount));
			    same = false;
			}
			else
			{
                // Both lists are sorted in place by DestinationID so that position i pairs
                // matching destinations. For example, local [3,1,2] and remote [1,2,3] both become
                // [1,2,3]. This changes the stored order of both entries.
                _partitionSchemeDestinations.Sort();
                typedEntry._partitionSchemeDestinations.Sort();

			    for(int i = 0; i < this._partitionSchemeDestinations.Count; i++)
			    {
			        SysPartitionSchemeDestination LocalDest = this._partitionSchemeDestinations[i];
			        SysPartitionSchemeDestination RemoteDest = typedEntry._partitionSchemeDestinations[i];
			        
			        // With IgnoreFileGroupAssignments set, equal counts alone make the
			        // destinations match.
			        if(!options.IgnoreFileGroupAssignments)
			        {
			            string localFilegroupName = this.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, LocalDest.DestinationDataSpaceID);
			            string remoteFilegroupName = typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, RemoteDest.DestinationDataSpaceID);
			            
			            if(!ComparisonHelper.CompareString(localFilegroupName, remoteFilegroupName, options.UseCaseSensitiveMatching))
						{
							if(diffFields == null) diffFields = new List<SchemaDifferenceField>();
							// The zero-based position i is embedded in the field names so each
							// differing destination gets its own entry.
							diffFields.Add(new SchemaDifferenceField("DestinationDataSpaceID (SubObject " + i.ToString() + ")", "destination_data_space_id (SubObject " + i.ToString() + ")", localFilegroupName, remoteFilegroupName, FieldDifferenceType.SubEntry));
						    same = false;
						}
			        }
			    }
			}
			
			differenceFields = diffFields;
			return same;
		}
		
		/// <summary>
		/// This calls our object outside of it's class. Dangerous for a few reasons, but we'll let it stay because it's very handy
		/// </summary>
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				// Lists the partition function first, then each distinct destination data space
				// once. Lookups that return null are left out. For example, destinations on data
				// spaces 2, 2 and 3 lead to lookups for 2 and 3 only.
				List<SysEntry> results = new List<SysEntry>();
				SysEntry tempEntry;
				
				tempEntry = this.Container.GetClassedObject(DatabaseObjectClass.PartitionFunction, _functionID);
				if(tempEntry != null) results.Add(tempEntry);
				
				List<int> partitionDataSpaces = new List<int>();
				for(int i = 0; i < this._partitionSchemeDestinations.Count; i++)
				{
				    // Deduplication keeps the first-seen order of data space ids.
				    if(!partitionDataSpaces.Contains(this._partitionSchemeDestinations[i].DestinationDataSpaceID))
                        partitionDataSpaces.Add(this._partitionSchemeDestinations[i].DestinationDataSpaceID);
				}
				for(int i = 0; i < partitionDataSpaces .Count; i++)
				{
				    tempEntry = this.Container.GetClassedObject(DatabaseObjectClass.DataSpace, partitionDataSpaces[i]);
				    if(tempEntry != null) results.Add(tempEntry);
				}
				
				return results;
			}
		}
		
		/// <summary>
		/// This calls our object outside of it's class. Dangerous for a few reasons, but we'll let it stay because it's very handy
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				SysEntry tempEntry;
				
				// The partition function counts as the parent; this is null if Container cannot
				// resolve _functionID.
				tempEntry = this.Container.GetClassedObject(DatabaseObjectClass.PartitionFunction, _functionID);
				return tempEntry;
			}
		}
		
		/// <summary>
		/// Return the major ID of the object
		/// </summary>
		[XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				// The major id is the data space id, the same column-1 value FromDataReader groups
				// rows by.
				return _dataSpaceID;
			}
		}
		
		/// <summary>
		/// Return the minor ID of the object
		/// </summary>
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		}
		
		/// <summary>
		/// Return the name of the object, which, for some objects, has no meaning
		/// </summary>
		[XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return _name;
			}
		}
		
		/// <summary>
		/// Return the major ID of the object's parent
		/// </summary>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}
		
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return 0;
			}
		}

		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return 0;
			}
		}
		
		/// <summary>
		/// The object class of the object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				// Reports the DataSpace class; ObjectSubClass is what sets partition schemes apart
				// from other data spaces.
				return DatabaseObjectClass.DataSpace;
			}
		}
		
		/// <summary>
		/// The object subclass of the object..
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.PartitionScheme;
			}
		}
		
		/// <summary>
		/// What is the earliest version of the server that this element is compatible with?
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
                return DatabaseServerVersion.SqlServer2005;
			}
		}
		
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return false;
			}
		}

		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Partition Scheme";
			}
		}
		
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Partition Schemes";
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Properties.Resources.SysPartitionScheme;
			}
		}

		[XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return true;
			}
		}
		
		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return false;
			}
		}

		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return false;
			}
		}
		
		/// <summary>
		/// A null options throws ArgumentException. Generation types other than the four handled
		/// produce an empty script, which is still returned as a one-element ScriptStorage.
		/// </summary>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if(options == null) throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			
			StringBuilder scriptData = new StringBuilder(256);
			List<ScriptGenerationWarning> generationWarnings = new List<ScriptGenerationWarning>(0);
			
			switch (generationType)
			{
				//Drop Scripts
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
			    {
					scriptData.Append("DROP PARTITION SCHEME ");
					// DROP needs only the scheme name, passed through DelimitSqlIdentifier.
					scriptData.Append(_name.DelimitSqlIdentifier());
					break;
				}
				
				//Create Scripts
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
				{
					scriptData.Append("CREATE PARTITION SCHEME ");
					scriptData.AppendLine(_name.DelimitSqlIdentifier());
					scriptData.Append("AS PARTITION ");
					// The AS PARTITION clause uses the function name resolved through Container
					// from _functionID.
					scriptData.AppendLine(this.Container.GetClassedObjectName(DatabaseObjectClass.PartitionFunction, _functionID).DelimitSqlIdentifier());
					scriptData.Append("TO (");
					
					//Sort the partition items by their order
					_partitionSchemeDestinations.Sort();
					
				// Puts a comma, a line break and four spaces before every destination except the
				// first. Two destinations a and b give "TO (a," then a new line, then "    b)".
				bool firstTime = true;
				//Destination DataSpace
				foreach(SysPartitionSchemeDestination partitionSchemeDestination in _partitionSchemeDestinations)
				{
					if(!firstTime)
					{
						scriptData.AppendLine(",");
						scriptData.Append("    ");
					}
					else firstTime = false;

					// Each destination's data space id is resolved to a name through Container;
					// repeated ids produce repeated names.
					scriptData.Append(this.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, partitionSchemeDestination.DestinationDataSpaceID).DelimitSqlIdentifier());
															
				}

				
					scriptData.Append(")");
					break;
				}
			}
			
			// The whole statement goes into a single-element script array.
			return new ScriptStorage(new string[]{scriptData.ToString()}, generationWarnings, this, serverVersion, generationType);
		}

		/// <summary>
		/// Builds a lookup of sys.partition_schemes by name, with quotes in the name escaped by
		/// EscapeSqlQuotes. serverVersion does not affect the text.
		/// </summary>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder scriptText = new StringBuilder(128);
			scriptText.Append("SELECT * FROM [sys].[partition_schemes] ");
			scriptText.Append("WHERE ");
			scriptText.Append("[name] = '");
			scriptText.Append(_name.EscapeSqlQuotes());
			scriptText.Append("'");
			
			return scriptText.ToString();
		}
		
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2005;
			}
		}

		public override bool IsSupportedOnAzure
		{
			get
			{
				return false;
			}
		}

		#endregion
	}

    /// <summary>
    /// A single Destination inside of a Partition Scheme
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    public class SysPartitionSchemeDestination : Garvibex.SchemaEngine.SchemaElements.SysSubEntry, IComparable
    {
		#region Public Properties

		/// <summary>
		/// A boolean value indicating if the object is valid (i.e. if it exists in the database)
		/// </summary>
		[XmlIgnore]
		public bool IsValid
		{
			get
			{
				return _isValid;
			}
		}
		
		public int DestinationID
		{
			get
			{
				return _destinationID;
			}
			set
			{
				_destinationID = value;
			}
		}
		
		public int DestinationDataSpaceID
		{
			get
			{
				return _destinationDataSpaceID;
			}
			set
			{
				_destinationDataSpaceID = value;
			}
		}
		
		#endregion


		#region Private Members
		
		/// <summary>
		/// Stays false until FromDataReader finds a non-null value in column 5 or 6.
		/// </summary>
		private bool _isValid = false;
        private int _destinationID;
        private int _destinationDataSpaceID;
        
		#endregion

		#region Public Members
		
		public SysPartitionSchemeDestination()
		{
		}
		
		/// <summary>
		/// Copies both ids, but IsValid keeps its default of false in the copy.
		/// </summary>
		public SysPartitionSchemeDestination(SysPartitionSchemeDestination SourceObject)
		{
			
			_destinationID = SourceObject.DestinationID;
			_destinationDataSpaceID = SourceObject.DestinationDataSpaceID;
		}
		
		private SysPartitionSchemeDestination(IDataReader DataReader)
		{
		    FromDataReader(DataReader);
		}

	    /// <summary>
	    /// Reads only columns 5 and 6 of the current row and never advances the reader. Either
	    /// column being non-null marks the destination valid. The return value is always false.
	    /// </summary>
	    public override bool FromDataReader(IDataReader dataReader)
	    {
            if (!dataReader.IsDBNull(5)) { _destinationID = dataReader.GetInt32(5); _isValid = true; }
            if (!dataReader.IsDBNull(6)) { _destinationDataSpaceID = dataReader.GetInt32(6); _isValid = true; }
			
			return false;
		}
	    
	    /// <summary>
	    /// Orders by DestinationID alone, ignoring the data space. Any argument that is not a
	    /// destination, null included, throws ArgumentException.
	    /// </summary>
	    public int CompareTo(Object obj)
	    {
	        if (obj is SysPartitionSchemeDestination)
	        {
	            SysPartitionSchemeDestination typedEntry = obj as SysPartitionSchemeDestination;
	            return this._destinationID.CompareTo(typedEntry._destinationID);
	        }
	        throw new ArgumentException("Cannot compare an object of type SysPartitionSchemeDestination with an object of a different type", "obj");
	    }
		#endregion
	}
}

#pragma warning restore 1591
