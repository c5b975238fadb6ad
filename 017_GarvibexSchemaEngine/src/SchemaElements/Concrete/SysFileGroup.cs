using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Text;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using System.Collections.Generic;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{ 
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysFileGroup : SysEntry
    {
        private string _name = string.Empty;
		private int _dataSpaceID;
		private Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType _type;
		private bool _isDefault;
		private bool _isReadOnly;
		#region XML Serialization Restrictions
		
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override AlterGenerationSupport SupportsAlter
		{
			get
			{
				return AlterGenerationSupport.Supported;
			}
		}
		#endregion XML Serialization Restrictions
		
        #region Public Properties
        /// <summary>
        /// Gets or sets the <see cref="DataSpace"/>'s name
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
		/// <summary>
		/// Gets or sets the Filegroup's data space identifier.
		/// </summary>
		public int DataSpaceID
		{
			get {return _dataSpaceID;}
			set {_dataSpaceID = value;}
		}


		/// <summary>
		/// Gets or sets the filegroup's data space type.
		/// </summary>
		public Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType Type
		{
			get {return _type;}
			set {_type = value;}
		}


		/// <summary>
		/// Gets or sets the value indicating whether this filegroup is the default.
		/// </summary>
		public bool IsDefault
		{
			get {return _isDefault;}
			set {_isDefault = value;}
		}


		/// <summary>
		/// Gets or sets the value indicating whether this filegroup is the read only.
		/// </summary>
		public bool IsReadOnly
		{
			get {return _isReadOnly;}
			set {_isReadOnly = value;}
		}
	
        #endregion
		#region Constructors
        public SysFileGroup()
        {
        }

		public SysFileGroup(SysFileGroup SourceObject)
		{
			Container = SourceObject.Container;
			_name = SourceObject.Name;
			_dataSpaceID = SourceObject.DataSpaceID;
			_type = SourceObject.Type;
			_isDefault = SourceObject.IsDefault;
			_isReadOnly = SourceObject.IsReadOnly;
		}
		private SysFileGroup(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		#endregion Constructors
        #region Overridden Methods
        public override bool FromDataReader(System.Data.IDataReader dataReader)
        {
			if(!dataReader.IsDBNull(0))
			{
				_name = dataReader.GetString(0);
			}
					if(!dataReader.IsDBNull(1))
			{
				_dataSpaceID = dataReader.GetInt32(1);
			}
					if(!dataReader.IsDBNull(2))
			{
				_type = (DataSpaceType)dataReader.GetByte(2);
			}
					if(!dataReader.IsDBNull(3))
			{
				_isDefault = dataReader.GetBoolean(3);
			}
					if(!dataReader.IsDBNull(4))
			{
				_isReadOnly = dataReader.GetBoolean(4);
			}
			return !dataReader.Read();
		}

		/// <summary>
		/// Checks equality with the provided filegroup. 
		/// </summary>
		/// <param name="entry">The filegroup against which to perform the equality check.</param>
		/// <param name="options">The <see cref="ComparisonOptions"/>.</param>
		/// <param name="additionalDifferences">The additional differences.</param>
		/// <param name="differenceFields">Out: The list of differences resulting from this equality check.</param>
		/// <returns>
		///     <b>True</b> if the filegroup is equal to the provided one, 
		///     <b>false</b> otherwise.
		/// </returns>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out System.Collections.Generic.IList<SchemaDifferenceField> differenceFields)
        {
			if (!(entry is SysFileGroup))
			{
				differenceFields = null;
				return false;
			}

			var to = entry as SysFileGroup;
			var differences = (List<SchemaDifferenceField>)null;
			bool isEqual = true;

			// Check IsDefault property.
			if (!options.IgnoreDataSpaceDefaultSelections)
			{
				if (_isDefault != to._isDefault)
				{
					if (differences == null)
    					differences = new List<SchemaDifferenceField>();

					differences.Add(new SchemaDifferenceField("IsDefault", "is_default", _isDefault.ToString(), to._isDefault.ToString(), FieldDifferenceType.MainEntry));
					isEqual = false;
				}
			}

			// Check IsReadOnly property.
			if (_isReadOnly != to._isReadOnly)
			{
				if (differences == null)
    				differences = new List<SchemaDifferenceField>();

				differences.Add(new SchemaDifferenceField("IsReadOnly", "is_read_only", _isReadOnly.ToString(), to._isReadOnly.ToString(), FieldDifferenceType.MainEntry));
				isEqual = false;
			}

			// Check Type property.
			if (_type != to._type)
			{
				if (differences == null)
    				differences = new List<SchemaDifferenceField>();

				differences.Add(new SchemaDifferenceField("Type", "type", _type.ToString(), to._type.ToString(), FieldDifferenceType.MainEntry));
				isEqual = false;
			}				
			
			differenceFields = differences;
			return isEqual;
		}
		
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
			    return new List<SysEntry>();
			}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
			    return null;
			}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override int ObjectMajorId 
		{
			get
			{
				return _dataSpaceID;
			}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override int ObjectMinorId 
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override string ObjectName
		{
			get
			{
				return _name;
			}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}



		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override int ObjectSchemaId
		{
			get
			{
				return 0;
			}
		}
		
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override int ObjectPrincipalId 
		{
			get 
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.DataSpace;
            }
        }
		[System.Xml.Serialization.XmlIgnoreAttribute()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.FileGroup;
            }
        }
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}
		public override bool IsTransactable( DatabaseServerVersion serverVersion )
		{
			return false;
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override bool RequiresDependencyChecking
		{
			get { return false; }
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override string RepresentativeNoun
		{
			get {return "Data Space";}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override string RepresentativePlural
		{
			get {return "Data Spaces";}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override System.Drawing.Image Icon
		{
			get {return Properties.Resources.SysFileGroup;}
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override bool IsComparable
		{
			get{return _dataSpaceID != 1;}
		}
		/// <summary>
		/// Indicates whether or not this object is owned by another
		/// object such as a SysTable for instance.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override bool HasOwner
		{
			get { return false; }
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override bool IsSchemaScoped
		{
			get{ return false;}
		}
		/// <summary>
		/// Generates all the SQL required to fully create an object without any
		/// dependecies. 
		/// </summary>
		/// <param name="options">
		/// The script generation options
		/// </param>
		/// <returns>
		/// The Transact-SQL required to fully create this filegroup without any dependencies.
		/// </returns>
		[Localizable(false)]
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
			if (options == null)
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

			var builder = new StringBuilder(256);
			var warnings = new List<ScriptGenerationWarning>(0);
			var scripts = new List<string>();

			switch (generationType)
			{
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
				{
					builder.AppendLine("DECLARE @sql nvarchar(4000)");
					builder.Append(Environment.NewLine);
					builder.Append("SET @sql = 'ALTER DATABASE [' + DB_NAME() + '] ADD FILEGROUP [");
					builder.Append(_name.EscapeSqlQuotes());
					builder.Append("]");
					
					if(_type == DataSpaceType.FilestreamDataFilegroup)
					{
						if(serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2008))
						{
							builder.AppendLine(" CONTAINS FILESTREAM");
						}
						else
						{
							warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, String.Format(CultureInfo.CurrentCulture, Strings.SysFileGroup_CONTAINS_FILESTREAM_property_of_file_group_can_only_be_specified_on_SQL_Server_versions_2008_and_later__File_group__0__created_without_CONTAINS_FILESTREAM_property_, ObjectDesriptiveName), this));
						}
					}
					else if(_type == DataSpaceType.MemoryOptimizedDataFilegroup)
					{
						if(serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2014))
						{
							builder.AppendLine(" CONTAINS MEMORY_OPTIMIZED_DATA");
						}
						else
						{
							warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, String.Format(CultureInfo.CurrentCulture, "CONTAINS MEMORY_OPTIMIZED_DATA property of file group can only be specified on SQL Server versions 2014 and later. File group {0} created without CONTAINS MEMORY_OPTIMIZED_DATA property.", ObjectDesriptiveName), this));
						}
					}
					builder.AppendLine("';");
					builder.AppendLine("EXEC (@sql);");
					scripts.Add(builder.ToString());
					builder.Length = 0;

					if (_isReadOnly)
					{
						builder.AppendLine("DECLARE @sql nvarchar(4000)");
						builder.Append(Environment.NewLine);
						builder.Append("SET @sql = 'ALTER DATABASE [' + DB_NAME() + '] MODIFY FILEGROUP [");
						builder.Append(_name.EscapeSqlQuotes());
						builder.AppendLine("] READONLY';");
						builder.AppendLine("EXEC (@sql);");
						scripts.Add(builder.ToString());
						builder.Length = 0;
					}
					if (_isDefault)
					{
						builder.AppendLine("DECLARE @sql nvarchar(4000)");
						builder.Append(Environment.NewLine);
						builder.Append("SET @sql = 'ALTER DATABASE [' + DB_NAME() + '] MODIFY FILEGROUP [");
						builder.Append(_name.EscapeSqlQuotes());
						builder.AppendLine("] DEFAULT';");
						if(serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
							builder.AppendLine("IF (SELECT [is_default] FROM [sys].[filegroups] WHERE [name] = '" + _name.EscapeSqlQuotes() + "') = 0");
						else
							builder.AppendLine("IF (SELECT ([status] & 16) FROM [sysfilegroups] WHERE [groupname] = '" + _name.EscapeSqlQuotes() + "') = 0");
						builder.AppendLine("EXEC (@sql);");
						scripts.Add(builder.ToString());
						builder.Length = 0;
					}

					if (options.AutoCreateFilesForFileGroups)
					{
						builder.AppendLine("DECLARE @sql nvarchar(4000)");
						builder.AppendLine("DECLARE @db_path nvarchar(4000)");
                        builder.Append(Environment.NewLine);

						if(serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
							builder.AppendLine("SET @db_path = (SELECT TOP 1 [physical_name] FROM [sys].[database_files] WITH (NOLOCK) where [type] = 0)");
						else
							builder.AppendLine("SET @db_path = (SELECT TOP 1 [filename] FROM [sysfiles] WITH (NOLOCK) WHERE [groupid] > 0)");

						builder.AppendLine();
						builder.AppendLine("WHILE RIGHT(@db_path,1) != '\\' AND LEN(@db_path) > 1");
						builder.AppendLine("BEGIN");
						builder.AppendLine("  SET @db_path = LEFT(@db_path, LEN(@db_path) - 1)");
						builder.AppendLine("END");
						builder.AppendLine();

						builder.AppendLine("SET @sql = 'ALTER DATABASE [' + db_name() + '] ADD FILE (");
						builder.Append("  NAME = ''").Append(_name.Replace("'", "''''")).AppendLine("_DATA'',");
						builder.Append("  FILENAME = ''' + @db_path + db_name() + '_").Append(_name.Replace("'", "''''")).AppendLine(".ndf'')");
						builder.Append("TO FILEGROUP [").Append(_name.EscapeSqlQuotes()).AppendLine("]';");
						builder.AppendLine();
						builder.AppendLine("EXEC (@sql);");

						scripts.Add(builder.ToString());
						builder.Length = 0;
					}
					break;
				}
				case ScriptGenerationType.Alter:
				{
					if (_isReadOnly)
					{
						builder.AppendLine("DECLARE @sql nvarchar(4000)");
						builder.Append(Environment.NewLine);
						builder.Append("SET @sql = 'IF FILEGROUPPROPERTY(''");
						builder.Append(_name.Replace("'", "''''"));
						builder.Append("'', ''IsReadOnly'') = 0 ");
						builder.Append("ALTER DATABASE [' + DB_NAME() + '] MODIFY FILEGROUP [");
						builder.Append(_name.EscapeSqlQuotes());
						builder.AppendLine("] READONLY';");
						builder.AppendLine("EXEC (@sql);");
						scripts.Add(builder.ToString());
						builder.Length = 0;
					}
					else
					{
						builder.AppendLine("DECLARE @sql nvarchar(4000)");
						builder.Append(Environment.NewLine);
						builder.Append("SET @sql = 'IF FILEGROUPPROPERTY(''");
						builder.Append(_name.Replace("'", "''''"));
						builder.Append("'', ''IsReadOnly'') = 1 ");
						builder.Append("ALTER DATABASE [' + DB_NAME() + '] MODIFY FILEGROUP [");
						builder.Append(_name.EscapeSqlQuotes());
						builder.AppendLine("] READWRITE';");
						builder.AppendLine("EXEC (@sql);");
						scripts.Add(builder.ToString());
						builder.Length = 0;
					}
					if (_isDefault)
					{
						builder.AppendLine("DECLARE @sql nvarchar(4000)");
						builder.Append(Environment.NewLine);
						builder.Append("SET @sql = 'ALTER DATABASE [' + DB_NAME() + '] MODIFY FILEGROUP [");
						builder.Append(_name.EscapeSqlQuotes());
						builder.AppendLine("] DEFAULT';");
						if(serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
							builder.AppendLine("IF (SELECT [is_default] FROM [sys].[filegroups] WHERE [name] = '" + _name.EscapeSqlQuotes() + "') = 0");
						else
							builder.AppendLine("IF (SELECT ([status] & 16) FROM [sysfilegroups] WHERE [groupname] = '" + _name.EscapeSqlQuotes() + "') = 0");
						builder.AppendLine("EXEC (@sql);");
						scripts.Add(builder.ToString());
						builder.Length = 0;
					}
                    break;
				}
				case ScriptGenerationType.DropPostCreate:
				case ScriptGenerationType.Drop:
				{
					scripts.Add(serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005) ? Resources.RemoveFilegroupFiles2005.Replace("$$FGNAME$$", _name.EscapeSqlQuotes()) : Resources.RemoveFilegroupFiles2000.Replace("$$FGNAME$$", _name.EscapeSqlQuotes()));

					builder.AppendLine("DECLARE @sql nvarchar(4000)");
					builder.Append(Environment.NewLine);
					builder.Append("SET @sql = 'ALTER DATABASE [' + DB_NAME() + '] REMOVE FILEGROUP [");
					builder.Append(_name.EscapeSqlQuotes());
					builder.AppendLine("]';");
					builder.AppendLine("EXEC (@sql);");
					scripts.Add(builder.ToString());
					break;
				}
			}

			return new ScriptStorage(scripts, warnings, this, serverVersion, generationType);
        }
		
		public override string GetPresenceCheckSql( DatabaseServerVersion serverVersion )
		{
			var builder = new StringBuilder(128);

			if (serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				builder.Append("SELECT * FROM [sysfilegroups] ");
				builder.Append("WHERE ");
				builder.Append("[groupname] = '");
				builder.Append(_name.EscapeSqlQuotes());
				builder.Append("'");
			}
			else
			{
				builder.Append("SELECT * FROM [sys].[data_spaces] ");
				builder.Append("WHERE ");
				builder.Append("[name] = '");
				builder.Append(_name.EscapeSqlQuotes());
				builder.Append("'");
			}

 			return builder.ToString();
		}
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}
		#endregion
	}
}
