using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Xml.Serialization;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[GeneratedCode("SchemaEngineCodeGenerator","1")]
	public sealed class SysUserSystemStoredProcedure : SysDefinableObject, IProgrammableObject, ISchemaScopedObject, IEntry, IServerScopeEntry
	{

		#region SchemaEngine Generated Code

		#region Constructors

		/// <summary>
		/// Creates a new instance of a User System Stored Procedure.
		/// </summary>
		public SysUserSystemStoredProcedure()
		{
		}

		/// <summary>
		/// Copies the state of another SysUserSystemStoredProcedure object into a new SysUserSystemStoredProcedure
		/// </summary>
		public SysUserSystemStoredProcedure(SysUserSystemStoredProcedure SourceObject)
		{
			this.Container = SourceObject.Container;
			_Name = SourceObject.Name;
			_ObjectID = SourceObject.ObjectId;
			_Definition = SourceObject.Definition;	
		}

		/// <summary>
		/// Creates a new instance of the <see cref="SysUserSystemStoredProcedure"/> object based on the properties of an <see cref="IDataReader"/>
		/// </summary>
		private SysUserSystemStoredProcedure(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		#endregion

		#region Properties

		public override int SchemaId
		{
			get { return 0; }
			set {  }
		}

		public override int PrincipalId
		{
			get { return 0; }
			set {  }
		}

		[XmlIgnore]
		public override bool RequiresAnsiNullQuotedIdentifierSettings
		{
			get { return false; }
		}

		[XmlIgnore]
		public override string CreateClause
		{
			get { return "PROCEDURE"; }
		}

		public override bool UsesAnsiNulls
		{
			get { return false; }
			set {  }
		}

		public override bool UsesQuotedIdentifier
		{
			get { return false; }
			set {  }
		}

		public override bool IsSchemaBound
		{
			get { return false; }
			set {  }
		}

		[XmlIgnore]
		public IEnumerable<SysParameter> Parameters { get {
			List<SysParameter> list = new List<SysParameter>();
			foreach (SysParameter item in Container.GetUserSystemStoredProcedureParameters(this).Select(suspp => suspp.ParameterObject))
			{
				item.Container = Container;
				list.Add(item);
			}
			list.Sort();
			return list;
		} }

		[XmlIgnore]
		public bool ParameterListRequiresBrackets { get { return false; } }

		private string _Name = String.Empty;

		/// <summary>
		/// The value of the <c>name</c> database column
		/// </summary>
		public override string Name
		{
			get { return _Name; }
			set
			{
				_Name = value;
			}
		}

		private int _ObjectID;

		/// <summary>
		/// The value of the <c>object_id</c> database column
		/// </summary>
		public override int ObjectId
		{
			get { return _ObjectID; }
			set
			{
				_ObjectID = value;
			}
		}

		private GarbeNix.Common.Helper.CompressibleString _Definition = String.Empty;

		/// <summary>
		/// The value of the <c>definition</c> database column
		/// </summary>
		public override string Definition
		{
			get { return _Definition; }
			set
			{
				_Definition = value;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Sets the state of the object based on an <see cref="IDataReader"/>
		/// </summary>
		/// <returns>True if successful</returns>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0)) { _Name = dataReader.GetString(0); }
			if (!dataReader.IsDBNull(1)) { _ObjectID = dataReader.GetInt32(1); }
			if (!dataReader.IsDBNull(2)) { _Definition = dataReader.GetString(2); }

			return (!dataReader.Read());
		}

		/// <summary>
		/// Determines if a User System Stored Procedure object is functionally equal to another.
		/// </summary>
		/// <param name="entry">The <see cref="SysEntry"/> object being compared to.</param>
		/// <param name="differenceFields">A list of <see cref="SchemaDifferenceField"/> objects representing the differences between the two objects.</param>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysUserSystemStoredProcedure))
			{
				differenceFields = null;
				return false;
			}
			SysUserSystemStoredProcedure comparedEntry = (entry as SysUserSystemStoredProcedure);

			List<SchemaDifferenceField> differences = null;
			bool isEqualentry = true;

			if (!ComparisonHelper.CompareString(this._Name, comparedEntry._Name, options.UseCaseSensitiveMatching))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("Name", "name", this._Name, comparedEntry._Name, FieldDifferenceType.MainEntry));
				isEqualentry = false;
			}

			if (ComparisonHelper.CompareText(this._Definition, comparedEntry._Definition, options, false, this, comparedEntry))
			{
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				differences.Add(new SchemaDifferenceField("Definition", "definition", this._Definition, comparedEntry._Definition, FieldDifferenceType.MainEntry));
				isEqualentry = false;
			}

			differenceFields = differences;
			return isEqualentry;
		}
		#endregion

		#region Overrides

		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> list = new List<SysEntry>();
				list.AddRange(ReferencedExecutableObjects);
				return list;
			}
		}

		/// <summary>
		/// The parent object of this object
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal { get { return null; } }

		/// <summary>
		/// The object ID pointing to the User System Stored Procedure
		/// </summary>
		[XmlIgnore]
		public override int ObjectMajorId { get { return _ObjectID; } }

		/// <summary>
		/// The object ID pointing to a related object
		/// </summary>
		[XmlIgnore]
		public override int ObjectMinorId { get { return 0; } }

		/// <summary>
		/// The name of the object
		/// </summary>
		[XmlIgnore]
		public override string ObjectName { get { return _Name; } }

		/// <summary>
		/// The object ID of the parent object
		/// </summary>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get { return 0; }
		}

		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get { return 0; }
		}

		[XmlIgnore]
		public override int ObjectPrincipalId { get { return 0; } }

		/// <summary>
		/// Gets the class of this object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.None; }
		}

		/// <summary>
		/// Gets the sub-class of this object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.UserSystemStoredProcedure; }
		}

		/// <summary>
		/// Gets a value that indicates the lowest version of Microsoft SQL Server supported by this object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2000; }
		}

		/// <summary>
		/// Determines if this object is transactable
		/// </summary>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/// <summary>
		/// Gets a value indicating whether or not the object is safe to drop without first checking for dependencies.
		/// </summary>
		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get { return true; }
		}

		/// <summary>
		/// Gets the noun representing the object.
		/// </summary>
		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get { return "User System Stored Procedure"; }
		}

		/// <summary>
		/// Gets the plural form of the representative noun of the object.
		/// </summary>
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get { return "User System Stored Procedures"; }
		}

		/// <summary>
		/// Gets an icon to represent the object.
		/// </summary>
		[XmlIgnore]
		public override Image Icon
		{
			get { return Resources.SysUserSystemStoredProcedure; }
		}

		/// <summary>
		/// Indicates if this object can be compared between two databases.
		/// </summary>
		[XmlIgnore]
		public override bool IsComparable
		{
			get { return true; }
		}

		[XmlIgnore]
		public override bool HasOwner
		{
			get { return false; }
		}

		/// <summary>
		/// Gets a value that indicates if this object is schema scoped or not.
		/// </summary>
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get { return false; }
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			return string.Empty;
		}

		/// <summary>
		/// Gets the lowest database server version supported by this object.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2000; }
		}

		#endregion

		#endregion
	}
}
