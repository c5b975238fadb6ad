using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using GarbeNix.Common.Helper;
using Garvibex.SchemaEngine.Interfaces;
using System.ComponentModel;
using System.Data;
using System.Text;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Exceptions;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations;
using System.Linq;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public sealed class SysSystemStoredProcedure : SysDefinableObject, IProgrammableObject
	{
		private string _name = String.Empty;
		private int _objectID;
		private CompressibleString _definition = String.Empty;

		public override int SchemaId
		{
			get
			{
				return 0;
			}
			set
			{
			}
		}
		public override int PrincipalId
		{
			get
			{
				return 0;
			}
			set
			{
			}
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
			get
			{
				return false;
			}
			set
			{
			}
		}

		public override bool UsesQuotedIdentifier
		{
			get
			{
				return false;
			}
			set
			{
			}
		}

		public override bool IsSchemaBound
		{
			get
			{
				return false;
			}
			set
			{
			}
		}

		[XmlIgnore]
		public IEnumerable<SysParameter> Parameters
		{
			get
			{
				var parameters = new List<SysParameter>();
				foreach (var parameter in Container.GetSystemStoredProcedureParameters(this).Select(sspp => sspp.ParameterObject))
				{
					parameter.Container = Container;
					parameters.Add(parameter);
				}
				parameters.Sort();
				return parameters;
			}
		}

		[XmlIgnore]
		public bool ParameterListRequiresBrackets
		{
			get { return false; }
		}

		public override string Name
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
		public override int ObjectId
		{
			get
			{
				return _objectID;
			}
			set
			{
				_objectID = value;
			}
		}
		public override string Definition
		{
			get
			{
				return _definition;
			}
			set
			{
				_definition = value;
			}
		}
		#region constructors / Factory
        public SysSystemStoredProcedure()
        {
        }

        public SysSystemStoredProcedure(SysSystemStoredProcedure SourceObject)
        {
            Container = SourceObject.Container;
            _name = SourceObject.Name;
            _objectID = SourceObject.ObjectId;
            _definition = SourceObject.Definition;
        }

        private SysSystemStoredProcedure(IDataReader DataReader )
		{
			FromDataReader(DataReader);
		}
		#endregion

		#region ISchemaEntry Members

		public override bool FromDataReader(System.Data.IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				_name = dataReader.GetString(0);
			}
			if (!dataReader.IsDBNull(1))
			{
				_objectID = dataReader.GetInt32(1);
			}
			if (!dataReader.IsDBNull(2))
			{
				_definition = dataReader.GetString(2);
			}

			return ! dataReader.Read();
		}

		#endregion
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences,  out IList<SchemaDifferenceField> differenceFields)
		{
			if (! (entry is SysSystemStoredProcedure))
			{
				differenceFields = null;
				return false;
			}
			SysSystemStoredProcedure other = (SysSystemStoredProcedure) entry;
			bool returnValue = true;
			List<SchemaDifferenceField> difs = null;
			if (!ComparisonHelper.CompareString(_name, other._name,options.UseCaseSensitiveMatching))
			{
				if (difs == null)
				{
					difs = new List<SchemaDifferenceField>();
				}
				difs.Add(new SchemaDifferenceField("Name","name", _name, other._name, FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			if (ComparisonHelper.CompareText(_definition,other._definition, options, false, this, other ))
			{
				if (difs == null)
				{
					difs = new List<SchemaDifferenceField>();
				}
				difs.Add(new SchemaDifferenceField("Definition", "definition", _definition, other._definition, FieldDifferenceType.MainEntry));
				returnValue = false;
			}
			differenceFields = difs;
			return returnValue;
		}
		#region IResolvableReference Members
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                var results = new List<SysEntry>();
                results.AddRange(ReferencedExecutableObjects);
                return results;
            }
        }

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get { return null; }
		}

        [XmlIgnore]
        public override int ObjectMajorId
        {
            get { return _objectID; }
        }

        [XmlIgnore]
        public override int ObjectMinorId
        {
            get { return 0; }
        }

        [XmlIgnore]
        public override string ObjectName
        {
            get { return _name; }
        }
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
        public override int ObjectPrincipalId
        {
            get { return 0; }
        }

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.None;
            }
        }

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.SystemStoredProcedure;
            }
        }

        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }

        
        #endregion

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }

		#region ISchemaElement Members
        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get { return true; }
        }
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return "System Stored Procedure"; }
        }
        [XmlIgnore]
        public override string RepresentativePlural
        {
            get { return "System Stored Procedures"; }
        }
        [XmlIgnore]
        public override System.Drawing.Image Icon
        {
            get { return Properties.Resources.SysSystemStoredProcedure; }
        }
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
        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get { return false; }
        }

        #endregion
        #region IScriptableObject Members

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            return String.Empty;
        }


        #endregion
        #region IOrderableObject Members

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }
		
		
		#endregion
	}
}
