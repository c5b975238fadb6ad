using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	
	/// <summary>
	/// Details a service contract
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public sealed class SysServiceContract : global::Garvibex.SchemaEngine.SchemaElements.SysEntry
	{
		private string _name = string.Empty;
		private int _serviceContractID;
		private int _principalID;
		private List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage> _serviceContractMessageUsages = new List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>();
        /// <summary>
		/// The name of the service contract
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
		/// <summary>
		/// The ID for this service contract
		/// </summary>
		public int ServiceContractID
		{
			get
			{
				return _serviceContractID;
			}
			set
			{
				_serviceContractID = value;
			}
		}
		/// <summary>
		/// The ID for the principal that owns this service contract
		/// </summary>
		public int PrincipalID
		{
			get
			{
				return _principalID;
			}
			set
			{
				_principalID = value;
			}
		}
		/// <summary>
		/// The message usage rules for this contract
		/// </summary>
		public List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage> ServiceContractMessageUsages
		{
			get
			{
				return _serviceContractMessageUsages;
			}
			set
			{
				_serviceContractMessageUsages = value;
			}
		}
        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        public SysServiceContract()
        {
        }
        /// <summary>
        /// Initializes a new instance of this class as a copy of the supplied object.
        /// </summary>
        public SysServiceContract(SysServiceContract SourceObject)
        {
            this.Container = SourceObject.Container;
            _name = SourceObject.Name;
            _serviceContractID = SourceObject.ServiceContractID;
            _principalID = SourceObject.PrincipalID;
            // Copy message usage rules
            for (int i = 0; i < SourceObject.ServiceContractMessageUsages.Count; i += 1)
            {
                _serviceContractMessageUsages.Add(new SysServiceContractMessageUsage(SourceObject.ServiceContractMessageUsages[i]));
            }
        }
        /// <summary>
        /// Initializes a new instance of this class from a DataReader.
        /// </summary>
        private SysServiceContract(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }
        
        
        /// <summary>
        /// Initializes this instance using data available from the supplied <see cref="IDataReader"/>
        /// </summary>
        /// <param name="dataReader">The data reader from which to pull the data</param>
        /// <returns><strong>true</strong> if the reader has no more rows; otherwise <strong>false</strong></returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
            // Initialize from data record.
            if (! dataReader.IsDBNull(0))
            {
                _name = dataReader.GetString(0);
            }
            if (! dataReader.IsDBNull(1))
            {
                _serviceContractID = dataReader.GetInt32(1);
            }
            if (! dataReader.IsDBNull(2))
            {
                _principalID = dataReader.GetInt32(2);
            }
            // Initialize message usage rules for related record
            // Discard record if not valid
            SysServiceContractMessageUsage message = new SysServiceContractMessageUsage();
            message.FromDataReader(dataReader);
            if (message.IsValid)
            {
                _serviceContractMessageUsages.Add(message);
            }
            // Loop additional records - exit on change or no data
            int workingID = dataReader.GetInt32(1);
            while (true)
            {
                if (! dataReader.Read())
                {
                    return true;
                }
                if (workingID != dataReader.GetInt32(1))
                {
                    break;
                }
                // Initialize message usage rules for related record
                // Discard record if not valid
                message = new SysServiceContractMessageUsage();
                message.FromDataReader(dataReader);
                if (message.IsValid)
                {
                    _serviceContractMessageUsages.Add(message);
                }
            }
            return false;
        }
        
        
        /// <summary>
        /// Compares this entry to another of the same type, and returns a value indicating
        /// whether or not the two entries are equal (identical)
        /// </summary>
        /// <param name="entry">The entry to which to compare this entry</param>
        /// <param name="options">The comparison options to use in comparison</param>
        /// <param name="additionalDifferences">Additional differences to consider in determining difference</param>
        /// <param name="differenceFields">A list of database entry fields that differ between the entries</param>
        /// <returns><strong>true</strong> if the entries match; otherwise <strong>false</strong></returns>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, System.Collections.Generic.IList<SchemaDifference> additionalDifferences, out System.Collections.Generic.IList<SchemaDifferenceField> differenceFields)
        {
            if (! (entry is SysServiceContract))
            {
                differenceFields = null;
                return false;
            }
            var otherEntry = entry as SysServiceContract;
            List<SchemaDifferenceField> differences = null;
            bool state = true;
            // Handle referenced objects
            if (! options.IgnoreObjectPrincipals)
            {
                string value1 = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string value2 = otherEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, otherEntry._principalID);
                if (! ComparisonHelper.CompareString(value1, value2, options.UseCaseSensitiveMatching))
                {
                    if (differences == null)
                    {
                        differences = new List<SchemaDifferenceField>();
                    }
                    differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", value1, value2, FieldDifferenceType.MainEntry));
                    state = false;
                }
            }
            // Handle related collections
            // Check collection count first
            if (this._serviceContractMessageUsages.Count != otherEntry._serviceContractMessageUsages.Count)
            {
                if (differences == null)
                {
                    differences = new List<SchemaDifferenceField>();
                }
                differences.Add(new SchemaDifferenceField("MessageUsage Count", "MessageUsage Count", _serviceContractMessageUsages.Count.ToString(), otherEntry._serviceContractMessageUsages.Count.ToString(), FieldDifferenceType.SubEntryCount));
                state = false; // No need to compare elements
            }
            else
            {
                // Check each element
                // Elements can be listed in any order so we have to find
                // matching objects
                List<PairedEntry<string, int>> workingList1 = new List<PairedEntry<string, int>>();
                List<PairedEntry<string, int>> workingList2 = new List<PairedEntry<string, int>>();
                // First, sort into temp lists
                for (int i = 0; i < _serviceContractMessageUsages.Count; i += 1)
                {
                    var mine = _serviceContractMessageUsages[i];
                    var theirs = otherEntry._serviceContractMessageUsages[i];
                    string myValue = Container.GetClassedObjectName(DatabaseObjectClass.MessageType, mine.MessageTypeID);
                    string theirValue = otherEntry.Container.GetClassedObjectName(DatabaseObjectClass.MessageType, theirs.MessageTypeID);
                    workingList1.Add(new PairedEntry<string, int>(myValue, i));
                    workingList2.Add(new PairedEntry<string, int>(theirValue, i));
                }
                // Then do the comparison
                workingList1.Sort(_nameComparison);
                workingList2.Sort(_nameComparison);
                for (int i = 0; i < workingList1.Count; i += 1)
                {
                    var mine = _serviceContractMessageUsages[workingList1[i].AssociatedEntry];
                    var theirs = otherEntry._serviceContractMessageUsages[workingList2[i].AssociatedEntry];
                    string myValue = Container.GetClassedObjectName(DatabaseObjectClass.MessageType, mine.MessageTypeID);
                    string theirValue = otherEntry.Container.GetClassedObjectName(DatabaseObjectClass.MessageType, theirs.MessageTypeID);
                    if (! ComparisonHelper.CompareString(myValue, theirValue, options.UseCaseSensitiveMatching))
                    {
                        if (differences == null)
                        {
                            differences = new List<SchemaDifferenceField>();
                        }
                        differences.Add(new SchemaDifferenceField("MessageTypeID (SubObject " + i + ")", "message_type_id (SubObject " + i + ")", myValue, theirValue, FieldDifferenceType.SubEntry));
                        state = false;
                    }
                    if (mine.IsSentByInitiator != theirs.IsSentByInitiator)
                    {
                        if (differences == null)
                        {
                            differences = new List<SchemaDifferenceField>();
                        }
                        differences.Add(new SchemaDifferenceField("IsSentByInitiator (SubObject " + i + ")", "is_sent_by_initiator (SubObject " + i + ")", mine.IsSentByInitiator.ToString(), theirs.IsSentByInitiator.ToString(), FieldDifferenceType.SubEntry));
                        state = false;
                    }
                    if (mine.IsSentByTarget != theirs.IsSentByTarget)
                    {
                        if (differences == null)
                        {
                            differences = new List<SchemaDifferenceField>();
                        }
                        differences.Add(new SchemaDifferenceField("IsSentByTarget (SubObject " + i + ")", "is_sent_by_target (SubObject " + i + ")", mine.IsSentByTarget.ToString(), theirs.IsSentByTarget.ToString(), FieldDifferenceType.SubEntry));
                        state = false;
                    }
                }
            }
            differenceFields = differences;
            return state;
        }
        
        /// <summary>
        /// Internal method to use for sorting
        /// </summary>
        private int _nameComparison(PairedEntry<string, int> left, PairedEntry<string, int> right)
        {
            return left.Entry.CompareTo(right.Entry);
        }
        
        /// <summary>
        ///  A list of entries that this entry references
        /// </summary>
        [XmlIgnore()]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                var references = new List<SysEntry>();
                var principal = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (principal != null)
                {
                    references.Add(principal);
                }
                List<int> messageTypeIDs = new List<int>();
                for (int i = 0; i < _serviceContractMessageUsages.Count; i += 1)
                {
                    if (! (messageTypeIDs.Contains(_serviceContractMessageUsages[i].MessageTypeID)))
                    {
                        messageTypeIDs.Add(_serviceContractMessageUsages[i].MessageTypeID);
                    }
                }
                for (int i = 0; i < messageTypeIDs.Count; i += 1)
                {
                    var messageType = this.Container.GetClassedObject(DatabaseObjectClass.MessageType, messageTypeIDs[i]);
                    if (messageType != null)
                    {
                        references.Add(messageType);
                    }
                }
                return references;
            }
        }

        /// <summary>
        /// Returns the parent object or <see langword="null">null</see> if none exists
        /// </summary>
        [XmlIgnore()]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
            }
        }

        /// <summary>
        /// The object ID of this entry
        /// </summary>
        [XmlIgnore()]
        public override int ObjectMajorId
        {
            get
            {
                return _serviceContractID;
            }
        }
        
        /// <summary>
        /// The object minor ID of this entry
        /// </summary>
        [XmlIgnore()]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }
        
        /// <summary>
        /// Returns the name assigned to a given database object
        /// </summary>
        [XmlIgnore()]
        public override string ObjectName
        {
            get
            {
                return _name;
            }
        }
        
        /// <summary>
        /// Returns the ID of a parent database object if applicable, or 0 if no parent exists
        /// </summary>
        [XmlIgnore()]
        public override int ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }
        /// <summary>
        /// Returns the schema ID assigned to this database object
        /// </summary>
        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get
            {
                return 0;
            }
        }
        
        /// <summary>
        /// Returns the ID of the security principal under which this database object is owned
        /// </summary>
        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get
            {
                return _principalID;
            }
        }
        
        /// <summary>
        /// Returns the class of database object this class represents
        /// </summary>
        [XmlIgnore()]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.ServiceContract;
            }
        }
        
        /// <summary>
        /// Returns the subclass of database object this class represents
        /// </summary>
        [XmlIgnore()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.ServiceContract;
            }
        }
        /// <summary>
        /// Returns the minimum compatibility level required for this object
        /// </summary>
        [XmlIgnore()]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
        /// <summary>
        /// Determines if this object type is transactable according to the specified server.
        /// </summary>
        /// <param name="serverVersion">The version of server to check</param>
        /// <returns>
        /// True if this object is transactable (capable of being
        /// part of a database transaction), false if regular
        /// </returns>
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }
        /// <summary>
        /// Determines whether or not this object requires dependency checking
        /// </summary>
        [XmlIgnore()]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// Returns a singular representative noun, usually the name of the
        /// database object class, but can be overloaded to return more
        /// appropriate values
        /// </summary>
        [XmlIgnore()]
        public override string RepresentativeNoun
        {
            get
            {
                return "Service Contract";
            }
        }
        
        /// <summary>
        /// Returns a plural representative noun, usually the name of the
        /// database object class, but can be overloaded to return more
        /// appropriate values
        /// </summary>
        [XmlIgnore()]
        public override string RepresentativePlural
        {
            get
            {
                return "Service Contracts";
            }
        }
        
        /// <summary>
        /// Returns an Image object containing an icon that represents
        /// the type of database object
        /// </summary>
        [XmlIgnore()]
        public override Image Icon
        {
            get
            {
                return Resources.SysServiceContract;
            }
        }
        
        /// <summary>
        /// Returns whether or not this database entry is comparable based on object stored
        /// status
        /// </summary>
        [XmlIgnore()]
        public override bool IsComparable
        {
            get
            {
                return (_serviceContractID > 65535);
            }
        }
        /// <summary>
        /// Indicates whether this object class has owners
        /// </summary>
        [XmlIgnore()]
        public override bool HasOwner
        {
            get
            {
                return true;
            }
        }
        
        /// <summary>
        /// Returns whether or not this database object is schema-scoped
        /// </summary>
        [XmlIgnore()]
        public override bool IsSchemaScoped
        {
            get
            {
                return false;
            }
        }
        
        /// <summary>
        /// Produces a set of T-SQL script to generate or drop this object on a server.
        /// </summary>
        /// <param name="generationType">The type of generation to perform</param>
        /// <param name="options">The options governing script generation</param>
        /// <param name="serverVersion">The version of the server for which to produce the script</param>
        /// <returns>A <see cref="ScriptStorage"/> object containing the generated T-SQL.</returns>
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }
            StringBuilder script = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
            // Script based on action required
            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    script.Append("DROP CONTRACT ");
                    script.Append(_name.DelimitSqlIdentifier());
                    break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    script.Append("CREATE CONTRACT ");
                    script.AppendLine(_name.DelimitSqlIdentifier());
                    string rootPrincipalOwner = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                    if (! String.IsNullOrEmpty(rootPrincipalOwner))
                    {
                        script.Append("AUTHORIZATION ");
                        script.AppendLine(rootPrincipalOwner.DelimitSqlIdentifier());
                    }
                    // Existing message usage rules
                    if (_serviceContractMessageUsages.Count > 0)
                    {
                        script.AppendLine("(");
                        bool first = true;
                        foreach (var messageUsage in _serviceContractMessageUsages)
                        {
                            if (! first)
                            {
                                script.AppendLine(",");
                            }
                            else
                            {
                                first = false;
                            }
                            script.Append(Container.GetClassedObjectName(DatabaseObjectClass.MessageType, messageUsage.MessageTypeID).DelimitSqlIdentifier());
                            if (messageUsage.IsSentByInitiator && messageUsage.IsSentByTarget)
                            {
                                script.Append(" SENT BY ANY");
                            }
                            else if (messageUsage.IsSentByInitiator)
                            {
                                script.Append(" SENT BY INITIATOR");
                            }
                            else if (messageUsage.IsSentByTarget)
                            {
                                script.Append(" SENT BY TARGET");
                            }
                        }
                        script.AppendLine(")");
                    }
                    
                    break;
            }            
            return new ScriptStorage(new string[]{script.ToString()}, warnings, this, serverVersion, generationType);
        }
        
        /// <summary>
        /// Returns the T-SQL that can be used to check if a database object
        /// of this type exists on the specified type of database
        /// </summary>
        /// <param name="serverVersion">The version of server to check</param>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder script = new StringBuilder(128);
            script.Append("SELECT * FROM [sys].[service_contracts] ");
            script.Append("WHERE ");
            script.Append("[name] = '");
            // Object name
            script.Append(this.ObjectName.EscapeSqlQuotes());
            script.Append("'");
            return script.ToString();
        }
        
        /// <summary>
        /// Returns the highest database compatibility level that object is known to work with
        /// </summary>
        /// <remarks>Please be aware that SQL Server typically exhibits backwards compatibility,
        /// although some objects may not exhibit it.</remarks>
        [XmlIgnore()]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
        /// <summary>
        /// Returns <see langword="true"/> if the object is supported on SQL Azure,
        /// or <see langword="false"/> if it is not
        /// </summary>
        /// <remarks>A substantial number of objects are not supported on Azure, because
        /// SQL Azure does not support all the same feature set as a regular SQL Server
        /// instance.</remarks>
        public override bool IsSupportedOnAzure
        {
            get
            {
                return false;
            }
        }
    }
}
