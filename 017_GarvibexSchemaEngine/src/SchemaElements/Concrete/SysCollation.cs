using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Sql;
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysCollation : SysEntry
	{
		private string _name = string.Empty;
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
		public SysCollation()
		{
		}
		public SysCollation(Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation SourceObject)
		{
			this.Container = SourceObject.Container;
			_name = SourceObject.Name;
		}
		private SysCollation(System.Data.IDataReader DataReader)
		{
			this.FromDataReader(DataReader);
		}
		public override bool FromDataReader(System.Data.IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				_name = dataReader.GetString(0);
			}
			return !dataReader.Read();
		}
		public override bool IsEqualTo(Garvibex.SchemaEngine.SchemaElements.SysEntry entry, Garvibex.SchemaEngine.Configuration.ComparisonOptions options, System.Collections.Generic.IList<Garvibex.SchemaEngine.Comparison.SchemaDifference> additionalDifferences, out System.Collections.Generic.IList<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differenceFields)
		{
			if (!(entry is Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation))
			{
				differenceFields = null;
				return false;
			}
			Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation otherCollation = entry as Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation;
			System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differences = null;
			bool isEqual = true;
			if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(this._name, otherCollation._name, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new System.Collections.Generic.List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
				}
				differences.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("Name", "name", this._name, otherCollation._name, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			differenceFields = differences;
			return isEqual;
		}
		[System.Xml.Serialization.XmlIgnore]
		internal override System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> ReferencedObjectsInternal
		{
			get
			{
				return new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>();
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		internal override Garvibex.SchemaEngine.SchemaElements.SysEntry ParentObjectInternal
		{
			get
			{
				return null;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return this._name;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return 0;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass ObjectClass
		{
			get
			{
				return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.None;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass.Collation;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2000;
			}
		}
		public override bool IsTransactable(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
		{
			return true;
		}
		[System.Xml.Serialization.XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return false;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Collation";
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Collations";
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get
			{
				return Garvibex.SchemaEngine.Properties.Resources.SysCollation;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return true;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return false;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return false;
			}
		}
		public override Garvibex.SchemaEngine.Generation.ScriptStorage Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType generationType, Garvibex.SchemaEngine.Configuration.GenerationOptions options, Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new System.ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}
			System.Text.StringBuilder schema = new System.Text.StringBuilder(256);
			System.Collections.Generic.List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning> warnings = new System.Collections.Generic.List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning>(0);
			return new Garvibex.SchemaEngine.Generation.ScriptStorage(new string[]
			{
				schema.ToString()
			}, warnings, this, serverVersion, generationType);
		}
		public override string GetPresenceCheckSql(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
		{
			return string.Empty;
		}
		[System.Xml.Serialization.XmlIgnore]
		public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2000;
			}
		}
	}
}
