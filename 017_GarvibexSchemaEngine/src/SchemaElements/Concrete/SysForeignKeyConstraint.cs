using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Text;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Comparison;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using System.Globalization;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Exceptions;
using Garvibex.SchemaEngine.Properties;


namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysForeignKeyConstraint : SysConstraint
    {
        public SysTable ReferencedTable
        {
            get
            {
                return this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _referencedObjectID) as SysTable;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        internal override string ConstraintSignature
        {
            get
            {
                StringBuilder content = new StringBuilder(1024);

                content.Append("FK");

                SysEntry referencedEntry = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _referencedObjectID);

                content.Append(referencedEntry.ObjectQualifiedName);

                _foreignKeyConstraintColumns.Sort();

                foreach (SysForeignKeyConstraintColumn column in _foreignKeyConstraintColumns)
                {
                    content.Append(this.Container.GetColumnName(_parentObjectID, column.ParentColumnID).DelimitSqlIdentifier());

                    content.Append(this.Container.GetColumnName(_referencedObjectID, column.ReferencedColumnID).DelimitSqlIdentifier());
                }

                content.Append(_updateReferentialAction.ToString());

                content.Append(_deleteReferentialAction.ToString());

                return content.ToString();
            }
        }

        private string _name = String.Empty;
        public override string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        private int _objectID;
        public override int ObjectId
        {
            get { return _objectID; }
            set { _objectID = value; }
        }

        private int _principalID;
        public override int PrincipalId
        {
            get { return _principalID; }
            set { _principalID = value; }
        }

        private int _schemaID;
        public override int SchemaId
        {
            get { return _schemaID; }
            set { _schemaID = value; }
        }

        private int _keyIndexID;
        public int KeyIndexID
        {
            get { return _keyIndexID; }
            set { _keyIndexID = value; }
        }

        private bool _isDisabled;
        public bool IsDisabled
        {
            get { return _isDisabled; }
            set { _isDisabled = value; }
        }

        private bool _isNotForReplication;
        public bool IsNotForReplication
        {
            get { return _isNotForReplication; }
            set { _isNotForReplication = value; }
        }

        private ForeignKeyReferentialAction _deleteReferentialAction;
        public ForeignKeyReferentialAction DeleteReferentialAction
        {
            get { return _deleteReferentialAction; }
            set { _deleteReferentialAction = value; }
        }

        private ForeignKeyReferentialAction _updateReferentialAction;
        public ForeignKeyReferentialAction UpdateReferentialAction
        {
            get { return _updateReferentialAction; }
            set { _updateReferentialAction = value; }
        }

        private bool _isSystemNamed;
        public bool IsSystemNamed
        {
            get { return _isSystemNamed; }
            set { _isSystemNamed = value; }
        }

        private int _parentObjectID;
        public int ParentObjectID
        {
            get { return _parentObjectID; }
            set { _parentObjectID = value; }
        }

        private int _referencedObjectID;
        public int ReferencedObjectID
        {
            get { return _referencedObjectID; }
            set { _referencedObjectID = value; }
        }

        private bool _isTableConstraint;
        public bool IsTableConstraint
        {
            get { return _isTableConstraint; }
            set { _isTableConstraint = value; }
        }

        private List<SysForeignKeyConstraintColumn> _foreignKeyConstraintColumns = new List<SysForeignKeyConstraintColumn>();
        public List<SysForeignKeyConstraintColumn> ForeignKeyConstraintColumns
        {
            get { return _foreignKeyConstraintColumns; }
            set { _foreignKeyConstraintColumns = value; }
        }


        public SysForeignKeyConstraint()
        {
        }

        public SysForeignKeyConstraint(SysForeignKeyConstraint SourceObject)
        {
            this.Container = SourceObject.Container;
            _name = SourceObject.Name;
            _objectID = SourceObject.ObjectId;
            _principalID = SourceObject.PrincipalId;
            _schemaID = SourceObject.SchemaId;
            _keyIndexID = SourceObject.KeyIndexID;
            _isDisabled = SourceObject.IsDisabled;
            _isNotForReplication = SourceObject.IsNotForReplication;
            _deleteReferentialAction = SourceObject.DeleteReferentialAction;
            _updateReferentialAction = SourceObject.UpdateReferentialAction;
            _isSystemNamed = SourceObject.IsSystemNamed;
            _parentObjectID = SourceObject.ParentObjectID;
            _referencedObjectID = SourceObject.ReferencedObjectID;
            _isTableConstraint = SourceObject.IsTableConstraint;

            for(int i = 0; i < SourceObject.ForeignKeyConstraintColumns.Count; i++)
            {
                _foreignKeyConstraintColumns.Add(new SysForeignKeyConstraintColumn(SourceObject.ForeignKeyConstraintColumns[i]));
            }
        }

        private SysForeignKeyConstraint(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {
            if(!dataReader.IsDBNull(0))
            {
                _name = dataReader.GetString(0);
            }
            if(!dataReader.IsDBNull(1))
            {
                _objectID = dataReader.GetInt32(1);
            }
            if(!dataReader.IsDBNull(2))
            {
                _principalID = dataReader.GetInt32(2);
            }
            if(!dataReader.IsDBNull(3))
            {
                _schemaID = dataReader.GetInt32(3);
            }
            if(!dataReader.IsDBNull(4))
            {
                _keyIndexID = dataReader.GetInt32(4);
            }
            if(!dataReader.IsDBNull(5))
            {
                _isDisabled = dataReader.GetBoolean(5);
            }
            if(!dataReader.IsDBNull(6))
            {
                _isNotForReplication = dataReader.GetBoolean(6);
            }
            if(!dataReader.IsDBNull(7))
            {
                _deleteReferentialAction = (ForeignKeyReferentialAction)dataReader.GetByte(7);
            }
            if(!dataReader.IsDBNull(8))
            {
                _updateReferentialAction = (ForeignKeyReferentialAction)dataReader.GetByte(8);
            }
            if(!dataReader.IsDBNull(9))
            {
                _isSystemNamed = dataReader.GetBoolean(9);
            }
            if(!dataReader.IsDBNull(11))
            {
                _parentObjectID = dataReader.GetInt32(11);
            }
            if(!dataReader.IsDBNull(13))
            {
                _referencedObjectID = dataReader.GetInt32(13);
            }
            if(!dataReader.IsDBNull(15))
            {
                _isTableConstraint = dataReader.GetBoolean(15);
            }

            SysForeignKeyConstraintColumn columns = new SysForeignKeyConstraintColumn();

            columns.FromDataReader(dataReader);

            if(columns.IsValid)
            {
                _foreignKeyConstraintColumns.Add(columns);
            }

            int currentKeyID = dataReader.GetInt32(1);

            while(dataReader.Read())
            {
                if(dataReader.GetInt32(1) != currentKeyID)
                {
                    return false;
                }

                columns = new SysForeignKeyConstraintColumn();

                columns.FromDataReader(dataReader);

                if(columns.IsValid)
                {
                    _foreignKeyConstraintColumns.Add(columns);
                }
            }

            return true;
        }

        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if(!(entry is SysForeignKeyConstraint))
            {
                differenceFields = null;

                return false;
            }

            SysForeignKeyConstraint targetKey = entry as SysForeignKeyConstraint;


            List<SchemaDifferenceField> differences = null;
            bool returnValue = true;



            if(!options.IgnoreObjectPrincipals)
            {
                // Explicit Ownership
                string thisPrincipalName = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string thatPrincipalName = targetKey.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, targetKey._principalID);

                if(!ComparisonHelper.CompareString(thisPrincipalName, thatPrincipalName, options.UseCaseSensitiveMatching))
                {
                    if(null == differences)
                    {
                        differences = new List<SchemaDifferenceField>();
                    }

                    differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipalName, thatPrincipalName, FieldDifferenceType.MainEntry));

                    returnValue = false;
                }
            }




            // Explicit Schema


            string thisSchemaName = this.Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
            string thatSchemaName = targetKey.Container.GetClassedObjectName(DatabaseObjectClass.Schema, targetKey._schemaID);

            if(!ComparisonHelper.CompareString(thisSchemaName, thatSchemaName, options.UseCaseSensitiveMatching))
            {
                if(null == differences)
                {
                    differences = new List<SchemaDifferenceField>();
                }

                differences.Add(new SchemaDifferenceField("SchemaID", "schema_id", thisSchemaName, thatSchemaName, FieldDifferenceType.MainEntry));

                returnValue = false;
            }





            // Check Primary Key Used
            if(!options.IgnoreKeyIndexProperties && _keyIndexID > 0 && targetKey._keyIndexID > 0)
            {
                // The ObjectID of the table is right for both

                SysIndexObject thisKeyIndex = this.Container.GetIndex(_referencedObjectID, _keyIndexID);
                SysIndexObject targetKeyIndex = targetKey.Container.GetIndex(targetKey._referencedObjectID, targetKey._keyIndexID);

                if(null != thisKeyIndex && null != targetKeyIndex)
                {
                    IList<SchemaDifferenceField> keyReferenceDifferences;

                    if(!thisKeyIndex.IsEqualTo(targetKeyIndex, options, additionalDifferences, out keyReferenceDifferences))
                    {
                        if(null == differences)
                        {
                            differences = new List<SchemaDifferenceField>();
                        }

                        differences.AddRange(keyReferenceDifferences);

                        returnValue = false;
                    }
                }
                else
                {
                    if(null == differences)
                    {
                        differences = new List<SchemaDifferenceField>();
                    }

                    differences.Add(
                            new SchemaDifferenceField("KeyIndexID", "key_index_id",
                            (null == thisKeyIndex) ? ("Not Found") : (thisKeyIndex.Name),
                            (null == targetKeyIndex) ? ("Not Found") : (targetKeyIndex.Name),
                            FieldDifferenceType.MainEntry));

                    returnValue = false;
                }
            }



            // Check Enabled
            if(!options.IgnoreWithNoCheck)
            {
                if(_isDisabled != targetKey._isDisabled)
                {
                    if(null == differences)
                    {
                        differences = new List<SchemaDifferenceField>();
                    }

                    differences.Add(new SchemaDifferenceField("IsDisabled", "is_disabled", _isDisabled.ToString(), targetKey._isDisabled.ToString(), FieldDifferenceType.MainEntry));

                    returnValue = false;
                }
            }


            // Check Not For Replication
            if(!options.IgnoreNotForReplication)
            {
                if(_isNotForReplication != targetKey._isNotForReplication)
                {
                    if(null == differences)
                    {
                        differences = new List<SchemaDifferenceField>();
                    }

                    differences.Add(new SchemaDifferenceField("IsNotForReplication", "is_not_for_replication", _isNotForReplication.ToString(), targetKey._isNotForReplication.ToString(), FieldDifferenceType.MainEntry));

                    returnValue = false;
                }
            }


            // Check Delete Referential Action
            if(!options.IgnoreReferentialActions)
            {
                if(_deleteReferentialAction != targetKey._deleteReferentialAction)
                {
                    if(null == differences)
                    {
                        differences = new List<SchemaDifferenceField>();
                    }

                    differences.Add(new SchemaDifferenceField("DeleteReferentialAction", "delete_referential_action", _deleteReferentialAction.ToString(), targetKey._deleteReferentialAction.ToString(), FieldDifferenceType.MainEntry));

                    returnValue = false;
                }
            }


            // Check Update Referential Action
            if(!options.IgnoreReferentialActions)
            {
                if(_updateReferentialAction != targetKey._updateReferentialAction)
                {
                    if(null == differences)
                    {
                        differences = new List<SchemaDifferenceField>();
                    }

                    differences.Add(new SchemaDifferenceField("UpdateReferentialAction", "update_referential_action", _updateReferentialAction.ToString(), targetKey._updateReferentialAction.ToString(), FieldDifferenceType.MainEntry));

                    returnValue = false;
                }
            }



            string thisParentName = this.Container.GetQualifiedObjectName(_parentObjectID);
            string thatParentName = targetKey.Container.GetQualifiedObjectName(targetKey._parentObjectID);

            if(!ComparisonHelper.CompareString(thisParentName, thatParentName, options.UseCaseSensitiveMatching))
            {
                if(null == differences)
                {
                    differences = new List<SchemaDifferenceField>();
                }

                differences.Add(new SchemaDifferenceField("ParentObjectID", "parent_object_id", thisParentName, thatParentName, FieldDifferenceType.MainEntry));

                returnValue = false;
            }



            string thisReferencedName = this.Container.GetQualifiedObjectName(_referencedObjectID);
            string thatReferencedName = targetKey.Container.GetQualifiedObjectName(targetKey._referencedObjectID);

            if(!ComparisonHelper.CompareString(thisReferencedName, thatReferencedName, options.UseCaseSensitiveMatching))
            {
                if(null == differences)
                {
                    differences = new List<SchemaDifferenceField>();
                }

                differences.Add(new SchemaDifferenceField("ReferencedObjectID", "referenced_object_id", thisReferencedName, thatReferencedName, FieldDifferenceType.MainEntry));

                returnValue = false;
            }


            // Compare Sub Entries

            if(_foreignKeyConstraintColumns.Count != targetKey._foreignKeyConstraintColumns.Count)
            {
                if(null == differences)
                {
                    differences = new List<SchemaDifferenceField>();
                }

                differences.Add(new SchemaDifferenceField("Column Count", "Column Count", _foreignKeyConstraintColumns.Count.ToString(), targetKey._foreignKeyConstraintColumns.Count.ToString(), FieldDifferenceType.SubEntryCount));

                returnValue = false;
            }
            else
            {
                _foreignKeyConstraintColumns.Sort();
                targetKey._foreignKeyConstraintColumns.Sort();

                for(int i = 0; i < _foreignKeyConstraintColumns.Count; i++)
                {
                    SysForeignKeyConstraintColumn thisColumn = _foreignKeyConstraintColumns[i];
                    SysForeignKeyConstraintColumn thatColumn = targetKey._foreignKeyConstraintColumns[i];

                    string thisParentColumnName = this.Container.GetColumnName(_parentObjectID, thisColumn.ParentColumnID);
                    string thatParentColumnName = targetKey.Container.GetColumnName(targetKey._parentObjectID, thatColumn.ParentColumnID);

                    if(!ComparisonHelper.CompareString(thisParentColumnName, thatParentColumnName, options.UseCaseSensitiveMatching))
                    {
                        if(null == differences)
                        {
                            differences = new List<SchemaDifferenceField>();
                        }

                        differences.Add(new SchemaDifferenceField("ParentColumnID (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", "parent_column_id (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", thisParentColumnName, thatParentColumnName, FieldDifferenceType.SubEntry));

                        returnValue = false;
                    }

                    string thisReferencedColumnName = this.Container.GetColumnName(_referencedObjectID, thisColumn.ReferencedColumnID);
                    string thatReferencedColumnName = targetKey.Container.GetColumnName(targetKey._referencedObjectID, thatColumn.ReferencedColumnID);

                    if(!ComparisonHelper.CompareString(thisReferencedColumnName, thatReferencedColumnName, options.UseCaseSensitiveMatching))
                    {
                        if(null == differences)
                        {
                            differences = new List<SchemaDifferenceField>();
                        }

                        differences.Add(new SchemaDifferenceField("ReferencedColumnID (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", "referenced_column_id (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", thisReferencedColumnName, thatReferencedColumnName, FieldDifferenceType.SubEntry));

                        returnValue = false;
                    }
                }
            }

            differenceFields = differences;

            return returnValue;
        }

        #region Dependency Checking

        [System.Xml.Serialization.XmlIgnore()]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> returnValue = new List<SysEntry>();

                // Get the principal ID
                SysEntry referencedEntry = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);

                // Add it if it is valid
                if(null != referencedEntry)
                {
                    returnValue.Add(referencedEntry);
                }

                // Get the schema ID
                referencedEntry = this.Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);

                // Add it if it is valid
                if(null != referencedEntry)
                {
                    returnValue.Add(referencedEntry);
                }

                // Get the Referenced Index's Key ID
                referencedEntry = this.Container.GetIndexOrEnforcedObject(_referencedObjectID, _keyIndexID);

                if(null != referencedEntry)
                {
                    returnValue.Add(referencedEntry);
                }

                // Get the Parent Object ID
                referencedEntry = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID);

                // Add it if it is valid
                if(null != referencedEntry)
                {
                    returnValue.Add(referencedEntry);
                }

                // Get the Referenced Object ID
                referencedEntry = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _referencedObjectID);

                // Add it if it is valid
                if(null != referencedEntry)
                {
                    returnValue.Add(referencedEntry);
                }

                foreach(SysForeignKeyConstraintColumn column in _foreignKeyConstraintColumns)
                {
                    SysEntry columnEntry = this.Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID, column.ParentColumnID);

                    // Add it if it is valid
                    if(null != columnEntry)
                    {
                        returnValue.Add(columnEntry);
                    }

                    columnEntry = this.Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _referencedObjectID, column.ReferencedColumnID);

                    // Add it if it is valid
                    if(null != columnEntry)
                    {
                        returnValue.Add(columnEntry);
                    }
                }

                return returnValue;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID);
            }
        }

        #endregion Dependency Checking

        #region ISchemaObject Interface

        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectMajorId
        {
            get
            {
                return _objectID;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override string ObjectName
        {
            get
            {
                return _name;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override int ParentObjectMajorId
        {
            get
            {
                return _parentObjectID;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectSchemaId
        {
            get
            {
                return _schemaID;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get
            {
                return _principalID;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.ObjectOrColumn; }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.ForeignKeyConstraint;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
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

        [System.Xml.Serialization.XmlIgnore()]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }
        #endregion ISchemaObject Interface

        [System.Xml.Serialization.XmlIgnore()]
        public override string RepresentativeNoun
        {
            get
            {
                return "Foreign Key Constraint";
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override string RepresentativePlural
        {
            get
            {
                return "Foreign Key Constraints";
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override System.Drawing.Image Icon
        {
            get
            {
                return Garvibex.SchemaEngine.Properties.Resources.SysForeignKeyConstraint;
            }
        }


        [System.Xml.Serialization.XmlIgnore()]
        public override bool IsComparable
        {
            get
            {
                // Explicit Parent
                return _isTableConstraint && (null != this.ParentObject && this.ParentObject.IsComparable);
            }
        }


        [System.Xml.Serialization.XmlIgnore()]
        public override bool HasOwner
        {
            get
            {
                return true;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public override bool IsSchemaScoped
        {
            get
            {
                return true;
            }
        }


        #region Generation


        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            return Script(generationType, options, serverVersion, false);
        }

        [System.ComponentModel.Localizable(false)]
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion, bool forInlineTableCreation)
        {
        if(null == options)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            StringBuilder FullBuffer = new StringBuilder(256);

            // create and set up the return values
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
            List<string> finalScript = new List<string>();

            // our check just to make sure
            switch(generationType)
            {
            case ScriptGenerationType.Drop:
            case ScriptGenerationType.DropPostCreate:
                finalScript.Add(DropScript());
                break;
            case ScriptGenerationType.Create:
            case ScriptGenerationType.CreatePostRestore:
                {

                    // get out the referenced table or view to make sure that it has something
                    // if the container is null then the tables are not linked
                    SysTable parentTable = ParentTable;

                    if(null != parentTable)
                    {
                        SysEntry possibleReferencedTable = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _referencedObjectID);

                        if(possibleReferencedTable is SysTable)
                        {
                            // make sure that the referenced table is actually a table not a view.
                            SysTable referencedTable = possibleReferencedTable as SysTable;

                            StringBuilder buffer1 = new StringBuilder(256);
                            StringBuilder buffer2 = new StringBuilder(256);

                            // look through the column as we need to write out the lines
                            // for the column pair, but each one just adds to the buffer
                            foreach(SysForeignKeyConstraintColumn column in _foreignKeyConstraintColumns)
                            {
                                if(buffer1.Length > 0)
                                {
                                    buffer1.Append(", ");
                                }
                                buffer1.Append(this.Container.GetColumnName(_parentObjectID, column.ParentColumnID).DelimitSqlIdentifier());

                                if(buffer2.Length > 0)
                                {
                                    buffer2.Append(", ");
                                }
                                buffer2.Append(this.Container.GetColumnName(_referencedObjectID, column.ReferencedColumnID).DelimitSqlIdentifier());
                            }

                            // For an InLine Table Create, columns are defined in line as a part of the CREATE TABLE call
                            if(!forInlineTableCreation)
                            {
                                FullBuffer.Append("ALTER TABLE ");
                                FullBuffer.AppendLine(parentTable.ObjectQualifiedName);

                                FullBuffer.AppendLine(IsDisabled ? "WITH NOCHECK " : "WITH CHECK ");

                                FullBuffer.Append("ADD ");
                            }

                            if(!options.AllowSystemNamedConstraints || !IsSystemNamed)
                            {
                                FullBuffer.Append("CONSTRAINT ");
                                FullBuffer.AppendLine(Name.DelimitSqlIdentifier());
                            }
                            else
                            {
                                FullBuffer.AppendLine();
                            }

                            FullBuffer.Append("FOREIGN KEY (");
                            FullBuffer.Append(buffer1.ToString());
                            FullBuffer.AppendLine(")");

                            FullBuffer.Append(" REFERENCES ");
                            FullBuffer.AppendLine(referencedTable.ObjectQualifiedName);

                            FullBuffer.Append("            (");
                            FullBuffer.Append(buffer2.ToString());
                            FullBuffer.AppendLine(")");

                            FullBuffer.Append("ON DELETE ");
                            FullBuffer.AppendLine(DeleteReferentialAction.GetSql());

                            FullBuffer.Append("ON UPDATE ");
                            FullBuffer.Append(UpdateReferentialAction.GetSql());

                            if(IsNotForReplication)
                            {
                                FullBuffer.AppendLine();
                                FullBuffer.Append("NOT FOR REPLICATION");
                            }

                            // For an InLine Table Create, columns are defined in line as a part of the CREATE TABLE call
                            if(!forInlineTableCreation)
                            {
                                FullBuffer.Append(";");
                            }

                            finalScript.Add(FullBuffer.ToString());


                            if(!options.AllowSystemNamedConstraints || !IsSystemNamed)
                            {
                                // now we need to set the NOCHECK
                                FullBuffer.Length = 0;
                                FullBuffer.Append("ALTER TABLE ");
                                FullBuffer.Append(parentTable.ObjectQualifiedName);
                                FullBuffer.Append(" ");
                                FullBuffer.Append(IsDisabled ? "NOCHECK CONSTRAINT " : "CHECK CONSTRAINT ");
                                FullBuffer.Append(Name.DelimitSqlIdentifier());
                                FullBuffer.Append(";");

                                finalScript.Add(FullBuffer.ToString());
                            }
                            else
                            {
                                if(IsDisabled)
                                {
                                    warnings.Add(
                                        new ScriptGenerationWarning
                                            (ScriptGenerationWarningLevel.Medium,
                                            string.Format(
                                                CultureInfo.CurrentCulture,
                                                Strings.SysForeignKeyConstraint_Cannot_disable_constraints_when_system_named_constraints_are_being_generated__Foreign_key_constraint__0__from_table__1__to_table__2__will_remain_enabled_,
                                                    this.Name,
                                                    parentTable.ObjectDesriptiveName,
                                                    referencedTable.ObjectDesriptiveName),
                                           this));
                                }
                            }
                        }
                    }
                }
                break;
            }

            // return
            return new ScriptStorage(finalScript, warnings, this, serverVersion, generationType);
        }
        #endregion

        #region Object Presence

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder sql = new StringBuilder(128);

            if(serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                sql.Append("SELECT * FROM [sysobjects] ");
                sql.Append("WHERE ");
                sql.Append("[id] = OBJECT_ID(N'");
                sql.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
                sql.Append("')");
                sql.Append(" AND OBJECTPROPERTY([id], 'IsForeignKey') = 1");
            }
            else
            {
                sql.Append("SELECT * FROM [sys].[foreign_keys] ");
                sql.Append("WHERE ");
                sql.Append("[object_id] = OBJECT_ID(N'");
                sql.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
                sql.Append("')");
                sql.Append(" AND OBJECTPROPERTY([object_id], 'IsForeignKey') = 1");
            }

            return sql.ToString();

        }
        #endregion Object Presence

        [System.Xml.Serialization.XmlIgnore()]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                if(_deleteReferentialAction > ForeignKeyReferentialAction.Cascade || _updateReferentialAction > ForeignKeyReferentialAction.Cascade)
                    return DatabaseServerVersion.SqlServer2005;

                return DatabaseServerVersion.SqlServer2000;
            }
        }
    }
}
