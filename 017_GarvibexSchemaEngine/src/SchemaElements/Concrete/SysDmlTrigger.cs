using System;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.CodeDom.Compiler;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Comparison;
using GarbeNix.Common;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysDmlTrigger : SysTableChildDefinableObject
    {
        #region Member Variables
        private string _name = string.Empty;
        private int _objectID;
        private int _schemaID;
        private int _principalID;
        private int _parentObjectID;
        private bool _isDisabled;
        private bool _isNotForReplication;
        private bool _isInsteadOfTrigger;
        private CompressibleString _definition = string.Empty;
        private bool _usesAnsiNulls;
        private bool _usesQuotedIdentifier;
        private bool _isSchemaBound;
        private bool _isRecompiled;
        private bool _nullOnNullInput;
        private int _executeAsPrincipalID;
        private List<SysDMLTriggerEvent> _dMLTriggerEvents = new List<SysDMLTriggerEvent>();
        #endregion

        #region Constructor
        public SysDmlTrigger() : base()
        {
        }

        public SysDmlTrigger(SysDmlTrigger SourceObject) : base()
        {
            Container = SourceObject.Container;

            _name = SourceObject.Name;
            _objectID = SourceObject.ObjectId;
            _schemaID = SourceObject.SchemaId;
            _principalID = SourceObject.PrincipalId;
            _parentObjectID = SourceObject.ParentObjectID;
            _isDisabled = SourceObject.IsDisabled;
            _isNotForReplication = SourceObject.IsNotForReplication;
            _isInsteadOfTrigger = SourceObject.IsInsteadOfTrigger;
            _definition = SourceObject.Definition;
            _usesAnsiNulls = SourceObject.UsesAnsiNulls;
            _usesQuotedIdentifier = SourceObject.UsesQuotedIdentifier;
            _isSchemaBound = SourceObject.IsSchemaBound;
            _isRecompiled = SourceObject.IsRecompiled;
            _nullOnNullInput = SourceObject.NullOnNullInput;
            _executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
            for( int i = 0; i < SourceObject.DMLTriggerEvents.Count; i++ )
            {
                _dMLTriggerEvents.Add(new SysDMLTriggerEvent(SourceObject.DMLTriggerEvents[i]));
            }
        }

        private SysDmlTrigger(IDataReader DataReader) : base()
        {
            FromDataReader(DataReader);
        }
        #endregion
        /// <summary>
        /// Populates this instance from the current row and the
        /// following rows that belong to the same trigger.
        /// </summary>
        /// <param name="dataReader"></param>
        /// <returns>true if the reader has no more rows.</returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
            if( !dataReader.IsDBNull(0) )
            {
                _name = dataReader.GetString(0);
            }
            if( !dataReader.IsDBNull(1) )
            {
                _objectID = dataReader.GetInt32(1);
            }
            if( !dataReader.IsDBNull(2) )
            {
                _schemaID = dataReader.GetInt32(2);
            }
            if( !dataReader.IsDBNull(3) )
            {
                _principalID = dataReader.GetInt32(3);
            }
            if( !dataReader.IsDBNull(4) )
            {
                _parentObjectID = dataReader.GetInt32(4);
            }
            if( !dataReader.IsDBNull(5) )
            {
                _isDisabled = dataReader.GetBoolean(5);
            }
            if( !dataReader.IsDBNull(6) )
            {
                _isNotForReplication = dataReader.GetBoolean(6);
            }
            if( !dataReader.IsDBNull(7) )
            {
                _isInsteadOfTrigger = dataReader.GetBoolean(7);
            }
            if( !dataReader.IsDBNull(8) )
            {
                _definition = dataReader.GetString(8);
            }
            if( !dataReader.IsDBNull(9) )
            {
                _usesAnsiNulls = dataReader.GetBoolean(9);
            }
            if( !dataReader.IsDBNull(10) )
            {
                _usesQuotedIdentifier = dataReader.GetBoolean(10);
            }
            if( !dataReader.IsDBNull(11) )
            {
                _isSchemaBound = dataReader.GetBoolean(11);
            }
            if( !dataReader.IsDBNull(12) )
            {
                _isRecompiled = dataReader.GetBoolean(12);
            }
            if( !dataReader.IsDBNull(13) )
            {
                _nullOnNullInput = dataReader.GetBoolean(13);
            }
            if( !dataReader.IsDBNull(14) )
            {
                _executeAsPrincipalID = dataReader.GetInt32(14);
            }


            SysDMLTriggerEvent newObject;

            newObject = new SysDMLTriggerEvent();
            newObject.FromDataReader(dataReader);
            if (newObject.IsValid)
                _dMLTriggerEvents.Add(newObject);

            #region Subquery DMLTriggerEvents
            int lastTriggerID = dataReader.GetInt32(1);
            while (dataReader.Read())
            {
                if (dataReader.GetInt32(1) != lastTriggerID)
                    return false;
                newObject = new SysDMLTriggerEvent();
                newObject.FromDataReader(dataReader);
                if (newObject.IsValid)
                    _dMLTriggerEvents.Add(newObject);
            }
            #endregion
            return true;

        }
        #region IComparable Implementation
        public override bool IsEqualTo(
            SysEntry entry,
            ComparisonOptions options,
            IList<SchemaDifference> additionalDifferences,
            out IList<SchemaDifferenceField> differenceFields)
        {
            if( !(entry is SysDmlTrigger) )
            {
                differenceFields = null;
                return false;
            }

            SysDmlTrigger comparisonObject = entry as SysDmlTrigger;
            List<SchemaDifferenceField> compareFields = null;
            bool returnValue = true;
            string thisParentName = Container.GetQualifiedObjectName(_parentObjectID);
            string otherParentName = comparisonObject.Container.GetQualifiedObjectName(comparisonObject._parentObjectID);
            if (!ComparisonHelper.CompareString(thisParentName, otherParentName, options.UseCaseSensitiveMatching))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("ParentObjectID", "parent_object_id", thisParentName, otherParentName, FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (!options.IgnoreWithNoCheck && (_isDisabled != comparisonObject._isDisabled))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("IsDisabled", "is_disabled", _isDisabled.ToString(), comparisonObject._isDisabled.ToString(), FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (!options.IgnoreNotForReplication && (_isNotForReplication != comparisonObject._isNotForReplication))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("IsNotForReplication", "is_not_for_replication", _isNotForReplication.ToString(), comparisonObject._isNotForReplication.ToString(), FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if ((_isInsteadOfTrigger != comparisonObject._isInsteadOfTrigger))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("IsInsteadOfTrigger", "is_instead_of_trigger", _isInsteadOfTrigger.ToString(), comparisonObject._isInsteadOfTrigger.ToString(), FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (ComparisonHelper.CompareText(_definition, comparisonObject._definition, options, false, this, comparisonObject))
            { 
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("Definition", "definition", _definition, comparisonObject._definition, FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (!options.IgnoreAnsiNulls && (_usesAnsiNulls != comparisonObject._usesAnsiNulls))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("UsesAnsiNulls", "uses_ansi_nulls", _usesAnsiNulls.ToString(), comparisonObject._usesAnsiNulls.ToString(), FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (!options.IgnoreQuotedIdentifier && (_usesQuotedIdentifier != comparisonObject._usesQuotedIdentifier))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("UsesQuotedIdentifier", "uses_quoted_identifier", _usesQuotedIdentifier.ToString(), comparisonObject._usesQuotedIdentifier.ToString(), FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (!options.IgnoreSchemaBinding && (_isSchemaBound != comparisonObject._isSchemaBound))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("IsSchemaBound", "is_schema_bound", _isSchemaBound.ToString(), comparisonObject._isSchemaBound.ToString(), FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (!options.IgnoreWithRecompile && (_isRecompiled != comparisonObject._isRecompiled))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("IsRecompiled", "is_recompiled", _isRecompiled.ToString(), comparisonObject._isRecompiled.ToString(), FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (!options.IgnoreNullOnNullInput && (_nullOnNullInput != comparisonObject._nullOnNullInput))
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", _nullOnNullInput.ToString(), comparisonObject._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
                returnValue = false;
            }
            if (!options.IgnoreObjectExecuteAsPrincipals)
            {
                string thisExecuteAsPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                string otherExecuteAsPrincipalName = comparisonObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, comparisonObject._executeAsPrincipalID);
                if (!ComparisonHelper.CompareString(thisExecuteAsPrincipalName, otherExecuteAsPrincipalName, options.UseCaseSensitiveMatching))
                {
                    if (compareFields == null)
                        compareFields = new List<SchemaDifferenceField>();
                    compareFields.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", thisExecuteAsPrincipalName, otherExecuteAsPrincipalName, FieldDifferenceType.MainEntry));
                    returnValue = false;
                }

            }
            if (_dMLTriggerEvents.Count != comparisonObject._dMLTriggerEvents.Count)
            {
                if (compareFields == null)
                    compareFields = new List<SchemaDifferenceField>();
                compareFields.Add(new SchemaDifferenceField("Event Count", "Event Count", _dMLTriggerEvents.Count.ToString(), comparisonObject._dMLTriggerEvents.Count.ToString(), FieldDifferenceType.SubEntryCount));
                returnValue = false;
            }
            else
            {
                _dMLTriggerEvents.Sort();
                comparisonObject._dMLTriggerEvents.Sort();
                for( int i = 0; i < _dMLTriggerEvents.Count; i++ )
                {
                    SysDMLTriggerEvent myObject = _dMLTriggerEvents[i];
                    SysDMLTriggerEvent comparisonItem = comparisonObject._dMLTriggerEvents[i];
                    if (!(myObject.IsFirst == comparisonItem.IsFirst))
                    {
                        if (compareFields == null)
                            compareFields = new List<SchemaDifferenceField>();
                        compareFields.Add(new SchemaDifferenceField(
                            "IsFirst (SubObject " + i.ToString() + ")",
                            "is_first (SubObject " + i.ToString() + ")",
                            myObject.IsFirst.ToString(),
                            comparisonItem.IsFirst.ToString(),
                            FieldDifferenceType.SubEntry));
                        returnValue = false;
                    }
                    if (!(myObject.IsLast == comparisonItem.IsLast))
                    {
                        if (compareFields == null)
                            compareFields = new List<SchemaDifferenceField>();
                        compareFields.Add(new SchemaDifferenceField(
                            "IsLast (SubObject " + i.ToString() + ")",
                            "is_last (SubObject " + i.ToString() + ")",
                            myObject.IsLast.ToString(),
                            comparisonItem.IsLast.ToString(),
                            FieldDifferenceType.SubEntry));
                        returnValue = false;
                    }
                }
            }
            differenceFields = compareFields;
            return returnValue;
        }
        #endregion
        #region ISchemaEntry Implementation
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> returnList;

                returnList = new List<SysEntry>();
                SysEntry parentObject = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID);
                if (parentObject != null)
                    returnList.Add(parentObject);
                SysEntry priObject = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
                if (priObject != null)
                    returnList.Add(priObject);
                SysEntry priObject2 = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (priObject2 != null)
                    returnList.Add(priObject2);
                returnList.AddRange(ReferencedExecutableObjects);
                if ((ParentTable != null) && (ParentTable.Columns != null))
                {
                    foreach (SysColumn column in ParentTable.Columns)
                    {
                        returnList.Add(column);
                    }
                }
                return returnList;
            }
        }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID);
            }
        }
        #endregion

        #region IGenericSchemaEntry Implementation
        [XmlIgnore]
        public override int ObjectMajorId
        {
            get
            {
                return _objectID;
            }
        }

        [XmlIgnore]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }

        [XmlIgnore]
        public override string ObjectName
        {
            get
            {
                return _name;
            }
        }

        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get
            {
                return _parentObjectID;
            }
        }

        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get
            {
                return _schemaID;
            }
        }

        [XmlIgnore]
        public override int ObjectPrincipalId
        {
            get
            {
                return _principalID;
            }
        }

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.ObjectOrColumn;
            }
        }

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.DmlTrigger;
            }
        }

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
            if( ContainsFullTextIndexReference )
                return false;

            return true;
        }

        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return true;
            }
        }

        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "DML Trigger";
            }
        }

        [XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "DML Triggers";
            }
        }

        [XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Properties.Resources.SysDMLTrigger;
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
                return true;
            }
        }

        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get
            {
                return true;
            }
        }

        public override ScriptStorage Script(
            ScriptGenerationType generationType,
            GenerationOptions options,
            DatabaseServerVersion serverVersion)
        {
            if( options == null )
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

            #region Preamble
            StringBuilder scriptBuilder = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
            List<string> scriptBuilders = new List<string>();
            #endregion

            #region Script Body
            switch( generationType )
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    scriptBuilder.Append("DROP TRIGGER ");
                    scriptBuilder.Append(ObjectQualifiedName);
                    scriptBuilders.Add(scriptBuilder.ToString());
                    break;

                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    scriptBuilders.Add(Definition);
                    if( options.KeepTriggerOrder )
                    {
                        foreach( SysDMLTriggerEvent dMLTriggerEvent in _dMLTriggerEvents )
                        {
                            if( dMLTriggerEvent.IsFirst || dMLTriggerEvent.IsLast )
                            {
                                StringBuilder triggerOrderBuilder = new StringBuilder(128);

                                triggerOrderBuilder.Append("sp_settriggerorder\r\n  @triggername = '");
                                triggerOrderBuilder.Append(ObjectSchemaName.EscapeSqlQuotes().DelimitSqlIdentifier());
                                triggerOrderBuilder.Append(".");
                                triggerOrderBuilder.Append(_name.EscapeSqlQuotes().DelimitSqlIdentifier());
                                triggerOrderBuilder.AppendLine("',");
                                if( dMLTriggerEvent.IsFirst )
                                {
                                    triggerOrderBuilder.AppendLine("  @order       = 'First',");
                                }
                                else if( dMLTriggerEvent.IsLast )
                                {
                                    triggerOrderBuilder.AppendLine("  @order       = 'Last',");
                                }
                                triggerOrderBuilder.Append("  @stmttype    = '");
                                triggerOrderBuilder.Append(dMLTriggerEvent.EventType.GetSql());
                                triggerOrderBuilder.Append("'");
                                scriptBuilders.Add(triggerOrderBuilder.ToString());
                            }
                        }
                    }
                    if( _isDisabled && ParentObject != null )
                    {
                        StringBuilder disableBuilder = new StringBuilder(128);

                        disableBuilder.Append("DISABLE TRIGGER ");
                        disableBuilder.AppendLine(ObjectQualifiedName);
                        disableBuilder.Append(@"ON ");
                        disableBuilder.Append(ParentObject.ObjectQualifiedName);
                        scriptBuilders.Add(disableBuilder.ToString());
                    }
                    break;

            }
            #endregion

            #region Postamble
            switch( generationType )
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    return new ScriptStorage(scriptBuilders, warnings, this, serverVersion, generationType);

                default:
                    return new ScriptStorage(
                        scriptBuilders,
                        warnings,
                        this,
                        serverVersion,
                        generationType,
                        _usesQuotedIdentifier,
                        _usesAnsiNulls);
            }
            #endregion
        }

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder scriptBuilder = new StringBuilder(128);

            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                scriptBuilder.Append("SELECT * FROM [sysobjects] ");
                scriptBuilder.Append(@"WHERE ");
                scriptBuilder.Append(@"[id] = OBJECT_ID(N'");
                scriptBuilder.Append(ObjectQualifiedName.EscapeSqlQuotes());
                scriptBuilder.Append(@"')");
                scriptBuilder.Append(" AND ");
                scriptBuilder.Append(@"[type] = 'TR'");
            }
            else
            {
                scriptBuilder.Append("SELECT * FROM [sys].[triggers] ");
                scriptBuilder.Append(@"WHERE ");
                scriptBuilder.Append(@"[object_id] = OBJECT_ID(N'");
                scriptBuilder.Append(ObjectQualifiedName.EscapeSqlQuotes());
                scriptBuilder.Append(@"')");
                scriptBuilder.Append(" AND ");
                scriptBuilder.Append(@"[type] = 'TR'");
                scriptBuilder.Append(" AND ");
                scriptBuilder.Append(@"[parent_class] = 1"); // Object or Column, to exclude DDL triggers.
            }

            return scriptBuilder.ToString();
        }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2000;
            }
        }
        #endregion

        #region Properties
        [XmlIgnore]
        public override bool RequiresAnsiNullQuotedIdentifierSettings
        {
            get
            {
                return true;
            }
        }

        [XmlIgnore]
        public override string CreateClause
        {
            get
            {
                return "TRIGGER";
            }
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

        public override int SchemaId
        {
            get
            {
                return _schemaID;
            }
            set
            {
                _schemaID = value;
            }
        }

        public override int PrincipalId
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

        public int ParentObjectID
        {
            get
            {
                return _parentObjectID;
            }
            set
            {
                _parentObjectID = value;
            }
        }

        public bool IsDisabled
        {
            get
            {
                return _isDisabled;
            }
            set
            {
                _isDisabled = value;
            }
        }

        public bool IsNotForReplication
        {
            get
            {
                return _isNotForReplication;
            }
            set
            {
                _isNotForReplication = value;
            }
        }

        public bool IsInsteadOfTrigger
        {
            get
            {
                return _isInsteadOfTrigger;
            }
            set
            {
                _isInsteadOfTrigger = value;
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

        public override bool UsesAnsiNulls
        {
            get
            {
                return _usesAnsiNulls;
            }
            set
            {
                _usesAnsiNulls = value;
            }
        }

        public override bool UsesQuotedIdentifier
        {
            get
            {
                return _usesQuotedIdentifier;
            }
            set
            {
                _usesQuotedIdentifier = value;
            }
        }

        public override bool IsSchemaBound
        {
            get
            {
                return _isSchemaBound;
            }
            set
            {
                _isSchemaBound = value;
            }
        }

        public bool IsRecompiled
        {
            get
            {
                return _isRecompiled;
            }
            set
            {
                _isRecompiled = value;
            }
        }

        public bool NullOnNullInput
        {
            get
            {
                return _nullOnNullInput;
            }
            set
            {
                _nullOnNullInput = value;
            }
        }

        public int ExecuteAsPrincipalID
        {
            get
            {
                return _executeAsPrincipalID;
            }
            set
            {
                _executeAsPrincipalID = value;
            }
        }

        public List<SysDMLTriggerEvent> DMLTriggerEvents
        {
            get
            {
                return _dMLTriggerEvents;
            }
            set
            {
                _dMLTriggerEvents = value;
            }
        }
        #endregion
    }
}
