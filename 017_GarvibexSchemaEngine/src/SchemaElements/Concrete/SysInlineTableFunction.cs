using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Text;
using System.Data;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using System.CodeDom.Compiler;
using System.Drawing;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    public class SysInlineTableFunction : SysDefinableObject, ITabularObject, ISchemaScopedObject, IEntry, IProgrammableObject, IResolvableTarget
    {
        private string _name = string.Empty;
        private int _objectID = 0;
        private int _principalID = 0;
        private int _schemaID = 0;
        private CompressibleString _definition = string.Empty;
        private bool _usesAnsiNulls = false;
        private bool _usesQuotedIdentifier = false;
        private bool _isSchemaBound = false;
        private bool _isRecompiled = false;
        private bool _nullOnNullInput = false;
        private int _executeAsPrincipalID = 0;
        private bool _isUserFunction = false;

        #region Calculated Properties
        [XmlIgnore()]
        public IEnumerable<SysColumn> Columns
        {
            get { return this.Container.GetColumnsForObject(this); }
        }

        [XmlIgnore()]
        public IEnumerable<SysParameter> Parameters
        {
            get { return this.Container.GetParametersForObject(this); }
        }

        [XmlIgnore()]
        public bool ParameterListRequiresBrackets
        {
            get { return true; }
        }
        #endregion
        [XmlIgnore()]
        public override bool RequiresAnsiNullQuotedIdentifierSettings
        {
            get { return true; }
        }

        [XmlIgnore()]
        public override string CreateClause
        {
            get { return "FUNCTION"; }
        }

        public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
        {
            return new SysInlineTableFunctionSynonym(resolvableObject, this);
        }

        public SysInlineTableFunction()
        {
        }

        public SysInlineTableFunction(SysInlineTableFunction SourceObject)
        {
            this.Container = SourceObject.Container;

            _name = SourceObject.Name;
            _objectID = SourceObject.ObjectId;
            _principalID = SourceObject.PrincipalId;
            _schemaID = SourceObject.SchemaId;
            _definition = SourceObject.Definition;
            _usesAnsiNulls = SourceObject.UsesAnsiNulls;
            _usesQuotedIdentifier = SourceObject.UsesQuotedIdentifier;
            _isSchemaBound = SourceObject.IsSchemaBound;
            _isRecompiled = SourceObject.IsRecompiled;
            _nullOnNullInput = SourceObject.NullOnNullInput;
            _executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
            _isUserFunction = SourceObject.IsUserFunction;
        }

        private SysInlineTableFunction(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!(dataReader.IsDBNull(0))) _name = dataReader.GetString(0);
            if (!(dataReader.IsDBNull(1))) _objectID = dataReader.GetInt32(1);
            if (!(dataReader.IsDBNull(2))) _principalID = dataReader.GetInt32(2);
            if (!(dataReader.IsDBNull(3))) _schemaID = dataReader.GetInt32(3);
            if (!(dataReader.IsDBNull(4))) _definition = dataReader.GetString(4);
            if (!(dataReader.IsDBNull(5))) _usesAnsiNulls = dataReader.GetBoolean(5);
            if (!(dataReader.IsDBNull(6))) _usesQuotedIdentifier = dataReader.GetBoolean(6);
            if (!(dataReader.IsDBNull(7))) _isSchemaBound = dataReader.GetBoolean(7);
            if (!(dataReader.IsDBNull(8))) _isRecompiled = dataReader.GetBoolean(8);
            if (!(dataReader.IsDBNull(9))) _nullOnNullInput = dataReader.GetBoolean(9);
            if (!(dataReader.IsDBNull(10))) _executeAsPrincipalID = dataReader.GetInt32(10);
            if (!(dataReader.IsDBNull(11))) _isUserFunction = dataReader.GetBoolean(11);

            return !dataReader.Read();
        }

        #region Object properties

        public override string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public override int ObjectId
        {
            get { return _objectID; }
            set { _objectID = value; }
        }

        public override int PrincipalId
        {
            get { return _principalID; }
            set { _principalID = value; }
        }

        public override int SchemaId
        {
            get { return _schemaID; }
            set { _schemaID = value; }
        }

        public override string Definition
        {
            get { return _definition; }
            set { _definition = value; }
        }

        public override bool UsesAnsiNulls
        {
            get { return _usesAnsiNulls; }
            set { _usesAnsiNulls = value; }
        }

        public override bool UsesQuotedIdentifier
        {
            get { return _usesQuotedIdentifier; }
            set { _usesQuotedIdentifier = value; }
        }

        public override bool IsSchemaBound
        {
            get { return _isSchemaBound; }
            set { _isSchemaBound = value; }
        }

        public bool IsRecompiled
        {
            get { return _isRecompiled; }
            set { _isRecompiled = value; }
        }

        public bool NullOnNullInput
        {
            get { return _nullOnNullInput; }
            set { _nullOnNullInput = value; }
        }

        public int ExecuteAsPrincipalID
        {
            get { return _executeAsPrincipalID; }
            set { _executeAsPrincipalID = value; }
        }

        public bool IsUserFunction
        {
            get { return _isUserFunction; }
            set { _isUserFunction = value; }
        }
        #endregion

        #region Comparison

        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysInlineTableFunction))
            {
                differenceFields = null;
                return false;
            }

            SysInlineTableFunction CompareObject = entry as SysInlineTableFunction;
            List<SchemaDifferenceField> differences = null;
            bool bEqual = true;

            if (!(options.IgnoreObjectPrincipals))
            {
                string sFound = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string sExpect = CompareObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, CompareObject._principalID);
                if (!(ComparisonHelper.CompareString(sFound, sExpect, options.UseCaseSensitiveMatching)))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", sFound, sExpect, FieldDifferenceType.MainEntry));
                    bEqual = false;
                }
            }

            {
                string sFound = this.Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
                string sExpect = CompareObject.Container.GetClassedObjectName(DatabaseObjectClass.Schema, CompareObject._schemaID);
                if (!(ComparisonHelper.CompareString(sFound, sExpect, options.UseCaseSensitiveMatching)))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(new SchemaDifferenceField("SchemaID", "schema_id", sFound, sExpect, FieldDifferenceType.MainEntry));
                    bEqual = false;
                }
            }

            if (ComparisonHelper.CompareText(_definition, CompareObject._definition, options, false, this, CompareObject))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("Definition", "definition", _definition, CompareObject._definition, FieldDifferenceType.MainEntry));
                bEqual = false;
            }

            if (!(options.IgnoreAnsiNulls) && (_usesAnsiNulls != CompareObject._usesAnsiNulls))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("UsesAnsiNulls", "uses_ansi_nulls", _usesAnsiNulls.ToString(), CompareObject._usesAnsiNulls.ToString(), FieldDifferenceType.MainEntry));
                bEqual = false;
            }

            if (!(options.IgnoreQuotedIdentifier) && (_usesQuotedIdentifier != CompareObject._usesQuotedIdentifier))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("UsesQuotedIdentifier", "uses_quoted_identifier", _usesQuotedIdentifier.ToString(), CompareObject._usesQuotedIdentifier.ToString(), FieldDifferenceType.MainEntry));
                bEqual = false;
            }

            if (!(options.IgnoreSchemaBinding) && (_isSchemaBound != CompareObject._isSchemaBound))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("IsSchemaBound", "is_schema_bound", _isSchemaBound.ToString(), CompareObject._isSchemaBound.ToString(), FieldDifferenceType.MainEntry));
                bEqual = false;
            }

            if (!(options.IgnoreWithRecompile) && (_isRecompiled != CompareObject._isRecompiled))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("IsRecompiled", "is_recompiled", _isRecompiled.ToString(), CompareObject._isRecompiled.ToString(), FieldDifferenceType.MainEntry));
                bEqual = false;
            }

            if (!(options.IgnoreNullOnNullInput) && (_nullOnNullInput != CompareObject._nullOnNullInput))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", _nullOnNullInput.ToString(), CompareObject._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
                bEqual = false;
            }

            if (!(options.IgnoreObjectExecuteAsPrincipals))
            {
                string sFound = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                string sExpect = CompareObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, CompareObject._executeAsPrincipalID);
                if (!(ComparisonHelper.CompareString(sFound, sExpect, options.UseCaseSensitiveMatching)))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", sFound, sExpect, FieldDifferenceType.MainEntry));
                    bEqual = false;
                }
            }

            differenceFields = differences;
            return bEqual;
        }

        #endregion

        #region Object methods

        [XmlIgnore()]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> objRet = new List<SysEntry>();

                SysEntry objPrincipal = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (objPrincipal != null) objRet.Add(objPrincipal);

                SysEntry objSchema = this.Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
                if (objSchema != null) objRet.Add(objSchema);

                SysEntry objExecuteAsPrincipal = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                if (objExecuteAsPrincipal != null) objRet.Add(objExecuteAsPrincipal);

                objRet.AddRange(this.ReferencedExecutableObjects);
                objRet.AddRange(TabularObjectExtender.ReferencedObjects(this));
                objRet.AddRange(ProgrammableObjectExtender.ReferencedObjects(this));

                return objRet;
            }
        }

        [XmlIgnore()]
        internal override SysEntry ParentObjectInternal
        {
            get { return this.Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID); }
        }

        [XmlIgnore()]
        public override int ObjectMajorId
        {
            get { return _objectID; }
        }

        [XmlIgnore()]
        public override int ObjectMinorId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override string ObjectName
        {
            get { return _name; }
        }

        [XmlIgnore()]
        public override int ParentObjectMajorId
        {
            get { return 0; }
        }

        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get { return _schemaID; }
        }

        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get { return _principalID; }
        }

        [XmlIgnore()]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.ObjectOrColumn; }
        }

        [XmlIgnore()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.InlineTableFunction; }
        }

        [XmlIgnore()]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            if (this.ContainsFullTextIndexReference)
            {
                return false;
            }
            return true;
        }

        [XmlIgnore()]
        public override bool RequiresDependencyChecking
        {
            get { return true; }
        }

        [XmlIgnore()]
        public override string RepresentativeNoun
        {
            get { return "Inline Table Function"; }
        }

        [XmlIgnore()]
        public override string RepresentativePlural
        {
            get { return "Inline Table Functions"; }
        }

        [XmlIgnore()]
        public override Image Icon
        {
            get { return Resources.SysInlineTableFunction; }
        }

        [XmlIgnore()]
        public override bool IsComparable
        {
            get { return _isUserFunction; }
        }

        [XmlIgnore()]
        public override bool HasOwner
        {
            get { return true; }
        }

        [XmlIgnore()]
        public override bool IsSchemaScoped
        {
            get { return true; }
        }

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder objSqlBuilder = new StringBuilder(128);
            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                objSqlBuilder.Append("SELECT * FROM [sysobjects] ");
                objSqlBuilder.Append("WHERE ");
                objSqlBuilder.Append("[id] = OBJECT_ID(N'");
                objSqlBuilder.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
                objSqlBuilder.Append("')");
                objSqlBuilder.Append(" AND OBJECTPROPERTY([id], 'IsInlineFunction') = 1");
            }
            else
            {
                objSqlBuilder.Append("SELECT * FROM [sys].[objects] ");
                objSqlBuilder.Append("WHERE ");
                objSqlBuilder.Append("[object_id] = OBJECT_ID(N'");
                objSqlBuilder.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
                objSqlBuilder.Append("')");
                objSqlBuilder.Append(" AND OBJECTPROPERTY([object_id], 'IsInlineFunction') = 1");
            }

            return objSqlBuilder.ToString();
        }

        [XmlIgnore()]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                DatabaseServerVersion ret = DatabaseServerVersion.SqlServer2000;
                foreach (SysParameter objParameter in this.Parameters)
                {
                    DatabaseServerVersion parmVersion = ComparisonHelper.GetVersionForType(objParameter.UserTypeID, this.Container);
                    if (parmVersion.IsHigherThan(ret))
                    {
                        ret = parmVersion;
                    }
                }
                return ret;
            }
        }
        #endregion
    }
}
