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
	/// Represents a SQL Server Server Principal
	/// </summary>
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public sealed class SysServerPrincipal : Garvibex.SchemaEngine.SchemaElements.SysEntry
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
		
		#endregion


		#region Private Members

        private string _name = string.Empty;
        
		#endregion

		#region Public Members
		
		public SysServerPrincipal()
		{
		}
		
		public SysServerPrincipal(SysServerPrincipal SourceObject)
		{
			this.Container = SourceObject.Container;
			
			_name = SourceObject.Name;
		}
		
		private SysServerPrincipal(IDataReader DataReader)
		{
		    FromDataReader(DataReader);
		}

		/// <summary>
		/// Reads the name from column 0, then advances the reader past this single row. Returns
		/// true only when no rows remain, so each principal takes exactly one row.
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if(!dataReader.IsDBNull(0))	_name = dataReader.GetString(0);
			
			return (dataReader.Read() == false);
		}
		
		public override Boolean IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if(!(entry is SysServerPrincipal))
			{
                differenceFields = null;
				return false;
			}
			
			SysServerPrincipal typedEntry = entry as SysServerPrincipal;
			List<SchemaDifferenceField> diffFields = null;
			Boolean same = true;
			
			// Name is the only field compared, so two principals differ only by name under the
			// chosen case-sensitivity setting.
			if(!ComparisonHelper.CompareString(this._name, typedEntry._name, options.UseCaseSensitiveMatching))
			{
				if(diffFields == null) diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField("Name","name",this._name,typedEntry._name,FieldDifferenceType.MainEntry));
			    same = false;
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
				// A new empty list on each call: principals reference nothing and have no parent.
				return new List<SysEntry>();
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
				return null;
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
				// All IDs are zero, so principals cannot be found by ID through the Container;
				// only ObjectName distinguishes them.
				return 0;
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
				// ObjectClass None with the ServerPrincipal subclass keeps principals out of
				// class/ID lookups such as GetClassedObject.
				return DatabaseObjectClass.None;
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
				return DatabaseObjectSubClass.ServerPrincipal;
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
                return DatabaseServerVersion.SqlServer2000;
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
				return "Server Principal";
			}
		}
		
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Server Principals";
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Properties.Resources.SysServerPrincipal;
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
		/// Every generation type produces one empty script string. Throws for null options before
		/// doing anything.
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
					break;
				}
				
				//Create Scripts
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
				{
					break;
				}
			}
			
			return new ScriptStorage(new string[]{scriptData.ToString()}, generationWarnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			// An empty query means no presence check is offered for principals.
			return string.Empty;
		}
		
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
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
}

#pragma warning restore 1591
