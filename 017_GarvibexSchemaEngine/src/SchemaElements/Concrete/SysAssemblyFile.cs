using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using System.Xml.Serialization;

using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.SchemaElements;

using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// SysAssemblyFile object
    /// </summary>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysAssemblyFile : SysEntry
    {
        #region Private Members
    
        private string _name = string.Empty;
        private int _assemblyID;
        private int _fileID;
        private byte[] _content;
      
        #endregion
    
        #region Protected Members
    
        #endregion
        #region Constructors
    
        /// <summary>
        /// Default constructor for SysAssemblyFile
        /// </summary>
        public SysAssemblyFile()
           : base()
        {
            // Nothing to do here
        }
    
        /// <summary>
        /// Constructor for SysAssemblyFile
        /// </summary>
        /// <param name="SourceObject">SysAssemblyFile object to copy</param>
        public SysAssemblyFile(SysAssemblyFile SourceObject)
        {
            Container = SourceObject.Container;
        
            _assemblyID = SourceObject.AssemblyID;
            _name = SourceObject.Name;
            _fileID = SourceObject.FileID;
            _content = SourceObject.Content;
        }
    
        /// <summary>
        /// Selective constructor for SysAssemblyFile
        /// </summary>
        private SysAssemblyFile(IDataReader DataReader)
           : base()
        {
            FromDataReader(DataReader);
        }
        #endregion
        #region Public Methods
        /// <summary>
        /// DataReader deserializer for SysAssemblyFile
        /// </summary>
        /// <param name="dataReader">IDataReader to deserialize from</param>
        /// <returns>True if more rows are available, false if at the end of the result set</returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
    
            if (!dataReader.IsDBNull(0))
            {
                _assemblyID = dataReader.GetInt32(0);
            }
        
            if (!dataReader.IsDBNull(1))
            {
                _name = dataReader.GetString(1);
            }
        
            if (!dataReader.IsDBNull(2))
            {
                _fileID = dataReader.GetInt32(2);
            }
        
            if (!dataReader.IsDBNull(3))
            {
                long fieldLength = dataReader.GetBytes(3, 0, null, 0, 0);
                _content = new byte[fieldLength];
                fieldLength = dataReader.GetBytes(3, 0, _content, 0, (int)fieldLength);
            }
        
            return !dataReader.Read();
        }
    
        /// <summary>
        /// Object comparison for SysAssemblyFile
        /// </summary>
        /// <param name="entry">SysAssemblyFile object to compare to this object</param>
        /// <param name="options">Comparison options that can influence outcomes</param>
        /// <returns>True if no differences are found</returns>
       public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysAssemblyFile))
            {
                differenceFields = null;
                return false;
            }
        
            SysAssemblyFile typedEntry = entry as SysAssemblyFile;
            List<SchemaDifferenceField> localDifferences = null;
            bool success = true;
        
        
            // Assume that comparison positions already controlled
            if (!ComparisonHelper.CompareBytes(this._content, typedEntry._content))
            {
                if (localDifferences == null) { localDifferences = new List<SchemaDifferenceField>(); }
                localDifferences.Add(new SchemaDifferenceField("Content", "content", (this._content ?? new byte[0]).ToString(), (typedEntry._content ?? new byte[0]).ToString(), FieldDifferenceType.MainEntry));
                success = false;
            }
        
            differenceFields = localDifferences;
            return success;
        }
        /// <summary>
        /// Returns with the SysAssemblyFile object was modeled from
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> returnValue = new List<SysEntry>();
            
                SysEntry referencedObject;
            
                referencedObject = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
                if (referencedObject != null)
                {
                    returnValue.Add(referencedObject);
                }
            
                return returnValue;
            }
        }
    
        /// <summary>
        /// Retrieves the parent object for server access checks
        /// </summary>
        [XmlIgnore]
        internal override SchemaEngine.SchemaElements.SysEntry ParentObjectInternal
        {
            get
            {
            
                return Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
            }
        }
        /// <summary>
        /// Returns with the SysAssemblyFile object's index
        /// </summary>
        [XmlIgnore]
        public override int ObjectMajorId
        {
            get
            {
                return _assemblyID;
            }
        }
    
        [XmlIgnore]
        public override int ObjectMinorId
        {
            get
            {
                return _fileID;
            }
        }
    
        /// <summary>
        /// Returns with the SysAssemblyFile object's name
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
        /// Returns the parent object id for the SysAssemblyFile
        /// </summary>
        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get
            {
                return (int)0;
            }
        }
    
        /// <summary>
        /// Returns the schema object id for the SysAssemblyFile
        /// </summary>
        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get
            {
                return (int)0;
            }
        }
    
        /// <summary>
        /// Returns the owner object id for the SysAssemblyFile
        /// </summary>
        [XmlIgnore]
        public override int ObjectPrincipalId
        {
            get
            {
                return (int)0;
            }
        }
    
    
        /// <summary>
        /// Provides the object class for the SysAssemblyFile object (used for securables)
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.AssemblyFile;
            }
        }
    
        /// <summary>
        /// Provides the object sub class for the SysAssemblyFile object (used for securables)
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.AssemblyFile;
            }
        }
    
    
        /// <summary>
        /// Retrieves the minimum backwards compatibility level CLR for this particular object class
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
    
        /// <summary>
        /// Retrieves whether data transfer can occur for this object
        /// </summary>
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }
    
        /// <summary>
        /// Retrieves whether the object has dependencies that should be determined to add or drop it, even when no references are detected in actual metadata during comparison
        /// </summary>
        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }
    
        /// <summary>
        /// Retrieve a human-readable string representing this object type
        /// </summary>
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "Assembly File";
            }
        }
    
        /// <summary>
        /// Retrieve a human-readable plural-form string representing this object type
        /// </summary>
        [XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "Assembly Files";
            }
        }
    
        /// <summary>
        /// Retrieves the icon for this object type
        /// </summary>
        [XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Properties.Resources.SysAssemblyFile;
            }
        }
    
        /// <summary>
        /// Retrieve wheter this object is comparable using specific comparison rules
        /// </summary>
        [XmlIgnore]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }
    
        /// <summary>
        /// Retrieve wheter this object should receive priority for differences
        /// </summary>
        [XmlIgnore]
        public override bool HasOwner
        {
        
            get
            {
                return false;
            }
        }
    
    
        /// <summary>
        /// Retrieve whether this object is schema scoped
        /// </summary>
        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get
            {
                return false;
            }
        }
    
    
        /// <summary>
        /// Scripts this SysAssemblyFile object
        /// </summary>
        /// <param name="generationType">Whether the object is being scripted for preceding a container create or refresh, or being scripted after the container has been created for post-creation objects and refreshes that include deltas</param>
        /// <param name="options">Generation options</param>
        /// <param name="serverVersion">Enumerated server version</param>
        /// <returns>Script storage holding the generated statement</returns>
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }
            StringBuilder sqlBuilder = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
        
            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    sqlBuilder.Append("ALTER ASSEMBLY ");
                    sqlBuilder.AppendLine(Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID).DelimitSqlIdentifier());
                    sqlBuilder.Append("DROP FILE N'");
                    sqlBuilder.Append(_name.EscapeSqlQuotes());
                    sqlBuilder.Append("'");
                
                    break;
            
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    sqlBuilder.Append("ALTER ASSEMBLY ");
                    sqlBuilder.AppendLine(Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID).DelimitSqlIdentifier());
                    sqlBuilder.Append("ADD FILE FROM ");
                    sqlBuilder.AppendLine(SqlObjectFormatter.GetFormattedSql(_content, string.Empty, false));
                    sqlBuilder.Append("AS N'");
                    sqlBuilder.Append(_name.EscapeSqlQuotes());
                    sqlBuilder.Append("'");
                
                    break;
            }
        
            return new ScriptStorage(new string[] {sqlBuilder.ToString()}, warnings, this, serverVersion, generationType);
        }
    
        /// <summary>
        /// Returns the SQL statement required to determine whether an object described by this 
        /// schema entry exists on the designated server (addresses by extracted object name, not description)
        /// </summary>
        /// <param name="serverVersion">Enumerated server version</param>
        /// <returns>String containing the SQL</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder normalSQL = new StringBuilder(128);
        
            normalSQL.Append("SELECT * FROM [sys].[assembly_files] ");
            normalSQL.Append("WHERE ");
        
            normalSQL.Append("[name] = '");
            normalSQL.Append(_name.EscapeSqlQuotes());
            normalSQL.Append("'");
        
            normalSQL.Append(" AND ");
        
            normalSQL.Append("[assembly_id] = (SELECT [assembly_id] FROM [sys].[assemblies] WHERE [name] = '");
            normalSQL.Append(Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID).EscapeSqlQuotes());
            normalSQL.Append("')");
        
            return normalSQL.ToString();
        }
    
        /// <summary>
        /// Provides the backwards compatibility level for this assembly
        /// </summary>
        /// <returns>Object compatibility level</returns>
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2005;
            }
        }
    
        /// <summary>
        /// Provides whether this assembly can be created on Microsoft Azure Databases
        /// </summary>
        public override bool IsSupportedOnAzure
        {
            get
            {
                return false;
            }
        }
        #region Public Properties
    
        public int AssemblyID
        {
            get { return _assemblyID; }
            set { _assemblyID = value; }
        }
    
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
    
        public int FileID
        {
            get { return _fileID; }
            set { _fileID = value; }
        }
    
        public byte[] Content
        {
            get { return _content; }
            set { _content = value; }
        }
        #endregion
    
        #region SubObject Accessors
    

       
    
    
        #endregion
    
        #endregion
        #region Internal Methods

        /// <summary>
        /// Locates the equivalent assembly file in another container, by way of the equivalent assembly
        /// </summary>
        internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
        {
            SysEntry equivalentAssembly = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID).GetObjectByEquivalent(container, options);
            if (equivalentAssembly != null)
            {
                SysAssemblyFile equivalentFile = equivalentAssembly.Container.GetAssemblyFile(equivalentAssembly.ObjectMajorId, _name, options);
                if (equivalentFile != null)
                {
                    return equivalentFile;
                }
            }
            return null;
        }

        #endregion
    }
}
