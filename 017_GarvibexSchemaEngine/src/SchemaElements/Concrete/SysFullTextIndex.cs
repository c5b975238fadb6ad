using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Data;
using System.Globalization;
using System.ComponentModel;
using System.CodeDom.Compiler;
using System.Xml.Serialization;

using GarbeNix.Common.Sql;

using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements.Concrete;


namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// CodeGenerator:Suppress
    /// </summary>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysFullTextIndex : SysEntry
    {
        /// <summary>
        /// The <see cref="ObjectID"/> property backing store.
        /// </summary>
        private int _objectID;

        /// <summary>
        /// The <see cref="UniqueIndexID"/> property backing store.
        /// </summary>
        private int _uniqueIndexID;

        /// <summary>
        /// The <see cref="FulltextCatalogID"/> property backing store.
        /// </summary>
        private int _fulltextCatalogID;

        /// <summary>
        /// The <see cref="IsEnabled"/> property backing store.
        /// </summary>
        private bool _isEnabled;

        /// <summary>
        /// The <see cref="ChangeTrackingState"/> property backing store.
        /// </summary>
        private FullTextIndexChangeTrackingState _changeTrackingState;

        /// <summary>
        /// The <see cref="StoplistID"/> property backing store.
        /// </summary>
        private int _stoplistID;

        /// <summary>
        /// The <see cref="DataSpaceID"/> property backing store.
        /// </summary>
        private int _dataSpaceID;

        /// <summary>
        /// The <see cref="PropertyListID"/> property backing store.
        /// </summary>
        private int _propertyListID;

        /// <summary>
        /// The <see cref="FullTextIndexColumns"/> property backing store.
        /// </summary>
        private List<SysFullTextIndexColumn> _fullTextIndexColumns = new List<SysFullTextIndexColumn>();


        #region Descriptive strings

        /// <summary>
        /// Gets the object descripive name.
        /// </summary>
        /// <value>
        /// The object descripive name.
        /// </value>
        /// <exclude />
        [XmlIgnore]
        public override string ObjectDesriptiveName
        {
            get
            {
                return string.Format(
                                     System.Globalization.CultureInfo.CurrentCulture,
                                     Properties.Strings.SysFullTextIndex_Full_Text_Index_on__0_, 
					Container.GetQualifiedObjectName(ObjectMajorId, false));
            }
        }

        #endregion

        #region ObjectGuidance Refactored

        /// <summary>
        /// Implementation for <see cref="SchemaEngine.SchemaElements.SysEntry.GetObjectByEquivalent"/>
        /// </summary>
        internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
            {
            SysEntry tableObject = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);

            if (tableObject == null)
                {
                return null;
                }

            SysEntry tableEquivalent = tableObject.GetObjectByEquivalent(container, options);
            if (tableEquivalent != null)
                {
                return container.GetClassedObject(DatabaseObjectClass.FullTextIndex, tableEquivalent.ObjectMajorId);
                }

            return null;
            }

        #endregion ObjectGuidance Refactored

        #region Associated properties

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public int ObjectID
        {
            get { return _objectID; }

            set { _objectID = value; }
        }

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public int UniqueIndexID
        {
            get { return _uniqueIndexID; }

            set { _uniqueIndexID = value; }
        }

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public int FulltextCatalogID
        {
            get { return _fulltextCatalogID; }

            set { _fulltextCatalogID = value; }
        }

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public bool IsEnabled
        {
            get { return _isEnabled; }

            set { _isEnabled = value; }
        }

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public FullTextIndexChangeTrackingState ChangeTrackingState
        {
            get { return _changeTrackingState; }

            set { _changeTrackingState = value; }
        }

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public int StoplistID
        {
            get { return _stoplistID; }

            set { _stoplistID = value; }
        }

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public int DataSpaceID
        {
            get { return _dataSpaceID; }

            set { _dataSpaceID = value; }
        }

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public int PropertyListID
        {
            get { return _propertyListID; }

            set { _propertyListID = value; }
        }

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public List<SysFullTextIndexColumn> FullTextIndexColumns
        {
            get { return _fullTextIndexColumns; }

            set { _fullTextIndexColumns = value; }
        }

        #endregion

        /// <summary>
        /// CodeGenerator:Suppress
        /// </summary>
        public SysFullTextIndex()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SysFullTextIndex"/> class.
        /// </summary>
        /// <param name="SourceObject">The source object.</param>
        public SysFullTextIndex(SysFullTextIndex SourceObject)
        {
            Container = SourceObject.Container;
            _objectID = SourceObject.ObjectID;
            _uniqueIndexID = SourceObject.UniqueIndexID;
            _fulltextCatalogID = SourceObject.FulltextCatalogID;
            _isEnabled = SourceObject.IsEnabled;
            _changeTrackingState = SourceObject.ChangeTrackingState;
            _stoplistID = SourceObject.StoplistID;
            _dataSpaceID = SourceObject.DataSpaceID;
            _propertyListID = SourceObject.PropertyListID;

            for (int j = 0; j < SourceObject.FullTextIndexColumns.Count; j++)
                {
                _fullTextIndexColumns.Add(new SysFullTextIndexColumn(SourceObject.FullTextIndexColumns[j]));
                }
        }

        /// <summary>
        /// Initializes a new instance of the SysFullTextIndex class using the supplied SqlDataReader.
        /// </summary>
        /// <param name="DataReader">The DataReader to pull the object from.</param>
        private SysFullTextIndex(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }
    
        #region Base methods overridden

        /// <summary>
        /// Populates the object from a data reader.
        /// </summary>
        /// <param name="dataReader">The data reader.</param>
        /// <returns>
        /// <see langword="true"/> if there is another entry to retrieve; 
        /// otherwise <see langword="false"/>.
        /// If the return is <see langword="true"/>, the <see cref="IDataReader.Read()"/> 
        /// method <b>has</b> been called, so this method should not call it.
        /// </returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0))
            {
                _objectID = dataReader.GetInt32(0);
            }

            if (!dataReader.IsDBNull(1))
            {
                _uniqueIndexID = dataReader.GetInt32(1);
            }

            if (!dataReader.IsDBNull(2))
            {
                _fulltextCatalogID = dataReader.GetInt32(2);
            }

            if (!dataReader.IsDBNull(3))
            {
                _isEnabled = dataReader.GetBoolean(3);
            }

            if (!dataReader.IsDBNull(4))
            {
                _changeTrackingState = (FullTextIndexChangeTrackingState)dataReader.GetByte(4);
            }

            if (!dataReader.IsDBNull(5))
            {
                _stoplistID = dataReader.GetInt32(5);
            }

            if (!dataReader.IsDBNull(6))
            {
                _dataSpaceID = dataReader.GetInt32(6);
            }

            if (!dataReader.IsDBNull(7))
            {
                _propertyListID = dataReader.GetInt32(7);
            }

            SysFullTextIndexColumn obj = new SysFullTextIndexColumn();
            obj.FromDataReader(dataReader);

            if (obj.IsValid) 
                {
                _fullTextIndexColumns.Add(obj);
                }

            int objID = dataReader.GetInt32(0);
            while (true)
                {
                if (!dataReader.Read())
                    {
                    break;
                    }

                if (dataReader.GetInt32(0) != objID)
                    {
                    return false;
                    }

                obj = new SysFullTextIndexColumn();
                obj.FromDataReader(dataReader);

                if (obj.IsValid)
                    {
                    _fullTextIndexColumns.Add(obj);
                    }
                }

            return true;
        }

        #endregion

        #region Compare methods

        /// <summary>
        /// Compares a schema entry are returns a list of differences, if any exist.
        /// </summary>
        /// <param name="entry">The entry to compare.</param>
        /// <param name="options">The comparison and generation options.</param>
        /// <param name="additionalDifferences">If not <see langword="null"/>, it contains differences that already
        /// exist for this object.</param>
        /// <param name="differenceFields">The offical difference fields.</param>
        /// <returns>
        /// <see langword="true"/> if both entries are the same, 
        /// otherwise <see langword="false"/>.
        /// </returns>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, 
            IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
            {
            if (!(entry is SysFullTextIndex))
                {
                differenceFields = null;
                return false;
                }

            SysFullTextIndex UserDefinedFullTextIndex = entry as SysFullTextIndex;
            List<SchemaDifferenceField> localDifferences = null;
            bool returnValue = true;

            string objectName = Container.GetQualifiedObjectName(_objectID);
            string targetObjectName = UserDefinedFullTextIndex.Container.GetQualifiedObjectName(UserDefinedFullTextIndex._objectID);
            if (!ComparisonHelper.CompareString(objectName, targetObjectName,
                options.UseCaseSensitiveMatching))
                {
                if (localDifferences == null)
                    {
                    localDifferences = new List<SchemaDifferenceField>();
                    }

                localDifferences.Add(new SchemaDifferenceField("ObjectID", "object_id", objectName,
                    targetObjectName, FieldDifferenceType.MainEntry));

                returnValue = false;
                }

            if (!options.IgnoreKeyIndexProperties && _uniqueIndexID > 0 && UserDefinedFullTextIndex._uniqueIndexID > 0)
                {
                SysIndexObject oldUniqueindex = Container.GetIndex(_objectID, _uniqueIndexID);
                SysIndexObject newUniqueindex = UserDefinedFullTextIndex.Container.GetIndex(
                    UserDefinedFullTextIndex._objectID, UserDefinedFullTextIndex._uniqueIndexID);

                if (oldUniqueindex != null && newUniqueindex != null)
                    {
                    IList<SchemaDifferenceField> tempDifferences;
                    bool UNIQUEIndexComaresOK = oldUniqueindex.IsEqualTo(newUniqueindex, options, additionalDifferences, out tempDifferences);
                    if (!UNIQUEIndexComaresOK)
                        {
                        if (localDifferences == null)
                            {
                            localDifferences = new List<SchemaDifferenceField>();
                            }

                        localDifferences.AddRange(tempDifferences);

                        returnValue = false;
                        }
                    }
                else
                    {
                    if (localDifferences == null)
                        {
                        localDifferences = new List<SchemaDifferenceField>();
                        }

                    localDifferences.Add(new SchemaDifferenceField("UniqueIndexID", "unique_index_id", 
                        (oldUniqueindex != null ? oldUniqueindex.Name : "Not Found"), 
                        (newUniqueindex != null ? newUniqueindex.Name : "Not Found"), 
                        FieldDifferenceType.MainEntry));

                    returnValue = false;
                    }
                }

            string fullTextCatalogName = Container.GetClassedObjectName(DatabaseObjectClass.FullTextCatalog, 
                _fulltextCatalogID);
            string targetFullTextCatalogName = UserDefinedFullTextIndex.Container.GetClassedObjectName(
                DatabaseObjectClass.FullTextCatalog,
                UserDefinedFullTextIndex._fulltextCatalogID);
            if (!ComparisonHelper.CompareString(fullTextCatalogName, targetFullTextCatalogName,
                options.UseCaseSensitiveMatching))
                {
                if (localDifferences == null)
                    {
                    localDifferences = new List<SchemaDifferenceField>();
                    }

                localDifferences.Add(new SchemaDifferenceField("FulltextCatalogID", "fulltext_catalog_id", 
                    fullTextCatalogName,
                    targetFullTextCatalogName, FieldDifferenceType.MainEntry));

                returnValue = false;
                }

            if (_isEnabled != UserDefinedFullTextIndex._isEnabled)
                {
                if (localDifferences == null)
                    {
                    localDifferences = new List<SchemaDifferenceField>();
                    }

                localDifferences.Add(new SchemaDifferenceField("IsEnabled", "is_enabled", _isEnabled.ToString(),
                    UserDefinedFullTextIndex._isEnabled.ToString(), FieldDifferenceType.MainEntry));

                returnValue = false;
                }

            if (!options.IgnoreFullTextIndexChangeTrackingStates && _changeTrackingState != UserDefinedFullTextIndex._changeTrackingState)
                {
                if (localDifferences == null)
                    {
                    localDifferences = new List<SchemaDifferenceField>();
                    }

                localDifferences.Add(new SchemaDifferenceField("ChangeTrackingState", "change_tracking_state", 
                    _changeTrackingState.ToString(), UserDefinedFullTextIndex._changeTrackingState.ToString(),
                    FieldDifferenceType.MainEntry));

                returnValue = false;
                }

            if (!options.IgnoreFullTextIndexStoplists)
                {
                string oldStoplistName = Container.GetClassedObjectName(DatabaseObjectClass.FullTextStopList,
                                                                        _stoplistID);
                string newStoplistName = UserDefinedFullTextIndex.Container.GetClassedObjectName(DatabaseObjectClass.FullTextStopList,
                                                                                                 UserDefinedFullTextIndex._stoplistID);

                if (!ComparisonHelper.CompareString(oldStoplistName, newStoplistName, 
                    options.UseCaseSensitiveMatching))
                    {
                    if (localDifferences == null)
                        {
                        localDifferences = new List<SchemaDifferenceField>();
                        }

                    localDifferences.Add(new SchemaDifferenceField("StoplistID", "stoplist_id", oldStoplistName, 
                        newStoplistName, FieldDifferenceType.MainEntry));

                    returnValue = false;
                    }
                }

            // DataSpaceID
            if (!options.IgnoreFileGroupAssignments)
                {
                string oldFileGroupName = Container.GetClassedObjectName(DatabaseObjectClass.DataSpace,
                                                                        _dataSpaceID);
                string newFileGroupName = UserDefinedFullTextIndex.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace,
                                                                                                 UserDefinedFullTextIndex._dataSpaceID);

                if (!ComparisonHelper.CompareString(oldFileGroupName, newFileGroupName, 
                    options.UseCaseSensitiveMatching))
                    {
                    if (localDifferences == null)
                        {
                        localDifferences = new List<SchemaDifferenceField>();
                        }

                    localDifferences.Add(new SchemaDifferenceField("DataSpaceID", "data_space_id", oldFileGroupName, 
                        newFileGroupName, FieldDifferenceType.MainEntry));

                    returnValue = false;
                    }
                }

            string propertyListName = Container.GetClassedObjectName(DatabaseObjectClass.FullTextPropertyList,
                _propertyListID);
            string newPropertyListName = UserDefinedFullTextIndex.Container.GetClassedObjectName(
                DatabaseObjectClass.FullTextPropertyList, UserDefinedFullTextIndex._propertyListID);
            if (!ComparisonHelper.CompareString(propertyListName, newPropertyListName, options.UseCaseSensitiveMatching))
                {
                if (localDifferences == null)
                    {
                    localDifferences = new List<SchemaDifferenceField>();
                    }

                localDifferences.Add(new SchemaDifferenceField("PropertyListID", "property_list_id", 
                    propertyListName, 
                    newPropertyListName, FieldDifferenceType.MainEntry));

                returnValue = false;
                }

            // FullTextIndexColumns
            if (_fullTextIndexColumns.Count != UserDefinedFullTextIndex._fullTextIndexColumns.Count)
                {
                if (localDifferences == null)
                    {
                    localDifferences = new List<SchemaDifferenceField>();
                    }

                localDifferences.Add(new SchemaDifferenceField("Column Count", "Column Count", 
                    _fullTextIndexColumns.Count.ToString(), UserDefinedFullTextIndex._fullTextIndexColumns.Count.ToString(),
                    FieldDifferenceType.SubEntryCount));

                returnValue = false;
                }
            else
                {
                // Number of indexed columns is equal, compare each one
                _fullTextIndexColumns.Sort();
                UserDefinedFullTextIndex._fullTextIndexColumns.Sort();
                for (int i = 0; i < _fullTextIndexColumns.Count; i++)
                    {
                    SysFullTextIndexColumn fullTextIndexColumn = _fullTextIndexColumns[i];
                    SysFullTextIndexColumn targetFullTextIndexColumn = UserDefinedFullTextIndex._fullTextIndexColumns[i];

                    // ColumnID
                    string columnName = Container.GetColumnName(_objectID, fullTextIndexColumn.ColumnID);
                    string targetColumnName = UserDefinedFullTextIndex.Container.GetColumnName(
                        UserDefinedFullTextIndex._objectID, 
                        targetFullTextIndexColumn.ColumnID);
                    if (!ComparisonHelper.CompareString(columnName, targetColumnName, options.UseCaseSensitiveMatching))
                        {
                        if (localDifferences == null)
                            {
                            localDifferences = new List<SchemaDifferenceField>();
                            }

                        localDifferences.Add(new SchemaDifferenceField("ColumnID (SubObject " + i.ToString() + ")",
                            "column_id (SubObject " + i.ToString() + ")", columnName, targetColumnName,
                            FieldDifferenceType.SubEntry));

                        returnValue = false;
                        }

                    // TypeColumnID
                    string typeColumnName = Container.GetColumnName(_objectID, fullTextIndexColumn.TypeColumnID);
                    string targetTypeColumnName = UserDefinedFullTextIndex.Container.GetColumnName(
                        UserDefinedFullTextIndex._objectID,
                        targetFullTextIndexColumn.TypeColumnID);
                    if (!ComparisonHelper.CompareString(typeColumnName, targetTypeColumnName, options.UseCaseSensitiveMatching))
                        {
                        if (localDifferences == null)
                            {
                            localDifferences = new List<SchemaDifferenceField>();
                            }

                        localDifferences.Add(new SchemaDifferenceField("TypeColumnID (SubObject " + i.ToString() + ")",
                            "type_column_id (SubObject " + i.ToString() + ")", typeColumnName, targetTypeColumnName,
                            FieldDifferenceType.SubEntry));

                        returnValue = false;
                        }

                    // LanguageID
                    if (fullTextIndexColumn.LanguageID != targetFullTextIndexColumn.LanguageID)
                        {
                        if (localDifferences == null)
                            {
                            localDifferences = new List<SchemaDifferenceField>();
                            }

                        localDifferences.Add(new SchemaDifferenceField("LanguageID (SubObject " + i.ToString() + ")",
                            "language_id (SubObject " + i.ToString() + ")", fullTextIndexColumn.LanguageID.ToString(),
                            targetFullTextIndexColumn.LanguageID.ToString(),
                            FieldDifferenceType.SubEntry));

                        returnValue = false;
                        }
                    }
                }

            differenceFields = localDifferences;
            return returnValue;
            }

        #endregion
        #region Reference methods

        #region Referenced objects

        /// <summary>
        /// Implementation for <see cref="SchemaEngine.SchemaElements.SysEntry.ReferencedObjects"/>
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
            {
            get
                {
                List<SysEntry> returnValue = new List<SysEntry>();

                SysEntry table = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
                if (table != null)
                    {
                    returnValue.Add(table);
                    }

                SysEntry uniqueIndex = Container.GetIndexOrEnforcedObject(_objectID, _uniqueIndexID);
                if (uniqueIndex != null)
                    {
                    returnValue.Add(uniqueIndex);
                    }

                SysEntry catalog = Container.GetClassedObject(DatabaseObjectClass.FullTextCatalog, _fulltextCatalogID);
                if (catalog != null)
                    {
                    returnValue.Add(catalog);
                    }

                SysEntry stoplist = Container.GetClassedObject(DatabaseObjectClass.FullTextStopList, _stoplistID);
                if (stoplist != null)
                    {
                    returnValue.Add(stoplist);
                    }

                SysEntry propertyList = Container.GetClassedObject(DatabaseObjectClass.FullTextPropertyList, _propertyListID);
                if (propertyList != null)
                    {
                    returnValue.Add(propertyList);
                    }

                SysEntry dataSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _dataSpaceID);
                if (dataSpace != null)
                    {
                    returnValue.Add(dataSpace);
                    }

                foreach (SysFullTextIndexColumn column in _fullTextIndexColumns)
                    {
                    SysEntry columnObj = Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID,
                        column.ColumnID);
                    if (columnObj != null)
                        {
                        returnValue.Add(columnObj);
                        }

                    SysEntry typeColumnObj = Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID,
                        column.TypeColumnID);
                    if (typeColumnObj != null)
                        {
                        returnValue.Add(typeColumnObj);
                        }
                    }

                return returnValue;
                }
            }
        #endregion Referenced objects 

        #region Parent object

        /// <summary>
        /// Implementation for <see cref="SchemaEngine.SchemaElements.SysEntry.ParentObject"/>. 
        /// </summary>
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
            {
            get
                {
                return Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
                }
            }

        #endregion Parent object

        #endregion

        #region ObjectID representation

        /// <summary>
        /// Gets a value representing this object's ObjectMajorId descriptor.
        /// </summary>
        /// <value>A value representing this object's ObjectMajorId descriptor.</value>
        [XmlIgnore]
        public override int ObjectMajorId
        {
            get 
            {
                return _objectID;
            }
        }
        

        /// <summary>
        /// Gets a value representing this object's ObjectMinorId descriptor.
        /// </summary>
        /// <value>A value representing this objects' ObjectMinorId.</value>
        [XmlIgnore]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }


        /// <summary>
        /// Gets the name of this entry.
        /// </summary>
        /// <value>The name of this entry.</value>
        [XmlIgnore]
        public override string ObjectName
            {
            get
                {
                return string.Empty;
                }
            }

        /// <summary>
        /// Gets the ObjectID of the parent object.
        /// </summary>
        /// <value>The ObjectID of the parent object.</value>
        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get
            {
                return _objectID;
            }
        }

        /// <summary>
        /// Gets the unique ID assigned to this object's schema.
        /// </summary>
        /// <value>The unique ID assigned to this object's schema.</value>
        [XmlIgnore]
        public override int ObjectSchemaId
            {
            get
                {
                return 0;
                }
            }

        /// <summary>
        /// Gets the unique ID assigned to this object's owner.
        /// </summary>
        /// <value>The unique ID assigned to this object's owner.</value>
        [XmlIgnore]
        public override int ObjectPrincipalId
            {
            get
                {
                return 0;
                }
            }
        #endregion

        #region Descriptive properties

        /// <summary>
        /// Gets the <c>DatabaseObjectClass</c> value representing the object type.
        /// </summary>
        /// <value>The <c>DatabaseObjectClass</c> value representing the object type.</value>
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.FullTextIndex;
            }
        }

        /// <summary>
        /// Gets the <c>DatabaseObjectSubClass</c> value representing the object type.
        /// </summary>
        /// <value>The <c>DatabaseObjectSubClass</c> value representing the object type.</value>
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.FullTextIndex;
            }
        }

        /// <summary>
        /// Gets the minimum compatibility level required for this object.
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
        /// Returns a <see cref="bool"/> value indicating whether an object is transactable.
        /// </summary>
        /// <param name="serverVersion">The server compatibiliuty level.</param>
        /// <returns>
        /// <see langword="true"/> if the object is transactable;
        /// otherwise <see langword="false"/>.
        /// </returns>
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
            {
            return false;
            }

        /// <summary>
        /// Returns a <see cref="NonTransactableItemPosition"/> value
        /// indicating whether this object should be placed before or after
        /// any standard objects.
        /// </summary>
        /// <param name="generationType">Type of the generation.</param>
        /// <returns>
        /// The recommended position for non-transactable objects.
        /// </returns>
        public override NonTransactableItemPosition NonTransactablePosition(ScriptGenerationType generationType)
            {
            if (generationType == ScriptGenerationType.Drop ||
                generationType == ScriptGenerationType.DropPostCreate)
                {
                return NonTransactableItemPosition.Before;
                }

            return NonTransactableItemPosition.After;
            }

        /// <summary>
        /// Gets a value indicating whether this object requires dependency checking.
        /// </summary>
        /// <value>
        /// <see langword="true"/> if this object requires dependency checking; otherwise, <see langword="false"/>.
        /// </value>
        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the singular noun to describe an item of this object type.
        /// </summary>
        /// <value>The singular noun to describe an item of this object type.</value>
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "Full Text Index";
            }
        }

        /// <summary>
        /// Gets the plural noun to describe multiple items of this object type.
        /// </summary>
        /// <value>The plural noun to describe multiple items of this object type.</value>
        [XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "Full Text Indexes";
            }
        }

        /// <summary>
        /// Gets the icon to use when displaying this object in the application.
        /// </summary>
        /// <value>The icon to use when displaying this object in the application.</value>
        [XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Resources.SysFullTextIndex;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this object can be compared. 
        /// </summary>
        /// <value>
        /// <see langword="true"/> if this object can be compared; otherwise, <see langword="false"/>.
        /// </value>
        [XmlIgnore]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }


        /// <summary>
        /// Gets a value indicating whether this instance has a principal owner.
        /// </summary>
        /// <value>
        ///     <see langword="true" /> if this instance has a principal owner; otherwise, <see langword="false" />.
        /// </value>
        [XmlIgnore]
        public override bool HasOwner
            {
            get
                {
                return false;
                }
            }

        /// <summary>
        /// Gets a value indicating whether this object is schema scoped.
        /// </summary>
        /// <value>
        /// <see langword="true"/> if this object is schema scoped; otherwise, <see langword="false"/>.
        /// </value>
        [XmlIgnore]
        public override bool IsSchemaScoped
            {
            get
                {
                return false;
                }
            }

        #endregion

        #region Generation paradigms

        /// <summary>
        /// Generates a script to dump this object's data.
        /// </summary>
        /// <param name="generationType">The type of generation.</param>
        /// <param name="options">The options for the object script generation.</param>
        /// <param name="serverVersion">The server version we're working off.</param>
        /// <returns>A list of formatted strings.</returns>
        public override ScriptStorage Script(ScriptGenerationType generationType, 
            GenerationOptions options, DatabaseServerVersion serverVersion)
            {
            if (options == null)
                {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
                }

            StringBuilder outputString = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

            switch (generationType)
                {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    {
                    // Retrieve parent object
                    SysEntry parent = ParentObject;

                    if (parent != null)
                        {
                        // Full-text index on the specified table is dropped, or, if no full-text index exists on the table, an error is raised.
                        outputString.Append(@"DROP FULLTEXT INDEX ON ");
                        outputString.Append(parent.ObjectQualifiedName);
                    }
                    }
                    break;

                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    {
                    // Retrieve parent object
                    SysEntry parent = ParentObject;
                    if (parent != null)
                        {
                        outputString.Append(@"CREATE FULLTEXT INDEX ON ");
                        outputString.AppendLine(parent.ObjectQualifiedName);

                        if (_fullTextIndexColumns.Count > 0)
                            {
                            outputString.Append(@"   (");

                            bool first = true;

                            foreach (SysFullTextIndexColumn indexedColumn in _fullTextIndexColumns)
                                {
                                if (!first)
                                    {
                                    outputString.AppendLine(@",");
                                    outputString.Append(@"    ");
                                    }

                                first = false;

                                // Get indexed column name, column name format [schema.object], or [object].
                                outputString.Append(StringExtensions.DelimitSqlIdentifier(
                                    Container.GetColumnName(_objectID, indexedColumn.ColumnID)));

                                // The TYPE COLUMN clause must be used when indexing binary document data
                                // in a varbinary, image, or xml column. Describes which document type is
                                // specified in doc_column_name.
                                if (indexedColumn.TypeColumnID > 0)
                                    {
                                    // Get indexed column type column name, column name format [schema.object], or [object]
                                    outputString.Append(@" TYPE COLUMN ");
                                    outputString.Append(StringExtensions.DelimitSqlIdentifier(
                                        Container.GetColumnName(_objectID, indexedColumn.TypeColumnID)));
                                    }

                                // The LANGUAGE clause indicates the default language of a column indexed for
                                // full-text search.
                                if (indexedColumn.LanguageID != 0)
                                    {
                                    outputString.Append(@" LANGUAGE ");
                                    outputString.Append(indexedColumn.LanguageID.ToString(
                                        CultureInfo.InvariantCulture));
                                    }
                                }

                            outputString.AppendLine(@")");
                            }

                        // Get key index name, column name format [schema.object], or [object]
                        outputString.Append(@"KEY INDEX ");
                        outputString.AppendLine(StringExtensions.DelimitSqlIdentifier(
                            Container.GetIndexName(_objectID, _uniqueIndexID)));

                        if (_fulltextCatalogID > 0)
                            {
                            SysEntry sysFulltextCatalog =
                                Container.GetClassedObject(DatabaseObjectClass.FullTextCatalog, _fulltextCatalogID);

                            if (sysFulltextCatalog is SysFullTextCatalog)
                                {
                                SysFullTextCatalog fulltextCatalog = sysFulltextCatalog as SysFullTextCatalog;

                                // The catalog is required to define what catalog stored the index.
                                outputString.Append(@"ON ");
                                outputString.Append(StringExtensions.DelimitSqlIdentifier(fulltextCatalog.Name));
                                outputString.AppendLine();
                                }
                            }

                        // Change tracking state for full-text index.
                        outputString.Append(@"WITH CHANGE_TRACKING = ");
                        switch (_changeTrackingState)
                            {
                            case FullTextIndexChangeTrackingState.Manual:
                                outputString.Append(@"MANUAL");
                                break;

                            case FullTextIndexChangeTrackingState.Auto:
                                outputString.Append(@"AUTO");
                                break;

                            case FullTextIndexChangeTrackingState.Off:
                                outputString.Append(@"OFF");
                                break;
                            }

                        if (_stoplistID > 0)
                            {
                            if (VersionHelper.IsLowerThan(serverVersion, DatabaseServerVersion.SqlServer2008))
                                {
                                // STOPLIST cannot be specified for a full text index on SQL Server versions prior to 2008
                                warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium,
                                    string.Format(CultureInfo.CurrentCulture,
                                    Strings.SysFullTextIndex_STOPLIST_cannot_be_specified_for_a_full_text_index_on_SQL_Server_versions_prior_to_2008__STOPLIST_will_not_be_specified_for_full_text_index_on_table__0__,
                                    parent.ObjectDesriptiveName),
                                    this));
                                }
                            else
                                {
                                SysEntry sysFulltextStoplist =
                                    Container.GetClassedObject(DatabaseObjectClass.FullTextStopList, _stoplistID);

                                if (sysFulltextStoplist is SysFullTextStopList)
                                    {
                                    SysFullTextStopList fulltextStoplist =
                                        sysFulltextStoplist as SysFullTextStopList;

                                    outputString.AppendLine(@",");
                                    outputString.Append(@"     STOPLIST = ");
                                    outputString.Append(StringExtensions.DelimitSqlIdentifier(fulltextStoplist.Name));
                                    }
                                }
                                    }
                        else 
                            {
                            if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2008))
                                {
                                if (_stoplistID == -1)
                                    {
                                    outputString.AppendLine(@",");
                                    outputString.Append(@"     STOPLIST = OFF");
                                    }
                                else
                                    {
                                    outputString.AppendLine(@",");
                                    outputString.Append(@"     STOPLIST = SYSTEM");
                                    }
                                }
                            }

                        if (_propertyListID > 0)
                            {
                            if (VersionHelper.IsLowerThan(serverVersion, DatabaseServerVersion.SqlServer2012))
                                {
                                // SEARCH PROPERTY LIST cannot be specified for a full text index on SQL Server versions prior to 2012
                                warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium,
                                    string.Format(CultureInfo.CurrentCulture,
                                    Strings.SysFullTextIndex_SEARCH_PROPERTY_LIST_cannot_be_specified_for_a_full_text_index_on_SQL_Server_versions_prior_to_2008__STOPLIST_will_not_be_specified_for_full_text_index_on_table__0__,
                                    parent.ObjectDesriptiveName),
                                    this));
                                }
                            else
                                {
                                SysEntry sysFulltextPropertyList =
                                    Container.GetClassedObject(DatabaseObjectClass.FullTextPropertyList, _propertyListID);

                                if (sysFulltextPropertyList is SysFullTextPropertyList)
                                    {
                                    SysFullTextPropertyList fullTextPropertyList =
                                        sysFulltextPropertyList as SysFullTextPropertyList;

                                    outputString.AppendLine(@",");
                                    outputString.Append(@"     SEARCH PROPERTY LIST = ");
                                    outputString.Append(StringExtensions.DelimitSqlIdentifier(fullTextPropertyList.Name));
                                    }
                                }
                            }

                        outputString.Append(@";");
                    }
                    }
                    break;
                }

            return new ScriptStorage(new string[] { outputString.ToString() }, warnings, this, serverVersion, generationType);
            }

        /// <summary>
        /// Gets an SQL query that can be run to check if this object exists on the server.
        /// </summary>
        /// <param name="serverVersion">The server version based on which to get the object presence check query.</param>
        /// <returns>An SQL query that will return an empty result set if the object does not exist on the server-level.</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
            {
            StringBuilder returnValue = new StringBuilder(128);

            returnValue.Append(@"SELECT * FROM [sys].[fulltext_indexes] ");
            returnValue.Append(@"WHERE ");
            returnValue.Append(@"[object_id] = OBJECT_ID('");
            returnValue.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
            returnValue.Append(@"')");

            return returnValue.ToString();
            }

        /// <summary>
        /// Gets the compatibility level required for this object to exist on the database engine.
        /// </summary>
        /// <value>The minimum server version required.</value>
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
            {
            get
                {
                if (_stoplistID != 0 || _dataSpaceID != 0)
                    {
                    return DatabaseServerVersion.SqlServer2008;
                    }

                return DatabaseServerVersion.SqlServer2005;
                }
            }
        #endregion
    }
}
