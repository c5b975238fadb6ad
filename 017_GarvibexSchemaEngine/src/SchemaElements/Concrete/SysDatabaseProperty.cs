#region Using Directives
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using UI = Garvibex.SchemaEngine.Properties.Resources;
#endregion
 
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// Defines a complete object definition for a SysDatabaseProperty
    /// schema database file. A partial database file contains, at a
    /// minimum, the object definition meta-data discussed in SysEntry.
    /// They may also contain additional metadata for specific database
    /// object types.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysDatabaseProperty : SysEntry
    {
        /// <summary />
        internal SysDatabaseProperty(Container.SchemaContainer container,
                                          SysEntry equivalentObject)
        {
            Container = container;
            SetEquivalentObject(equivalentObject);
            equivalentObject.SetEquivalentObject(this);
            _recoveryModel = 3;
        }
 
        /// <summary />
        internal override SysEntry GetObjectByEquivalentInternal(
            Container.SchemaContainer container, ComparisonOptions options)
        {
            return container.Properties;
        }
 
 
        /// <summary>
        /// Gets whether the ALTER statement is fully supported by the object.
        /// </summary>
        public override AlterGenerationSupport SupportsAlter
        {
            get
            {
                return AlterGenerationSupport.Supported;
            }
        }
 
#region Primary Key Properties
 
#endregion
#region Other Identifying Properties
 
        /// <summary>
        /// Gets or sets a DatabaseID.
        /// Database ID
        /// </summary>
        public short DatabaseID
        {
            get { return _databaseID; }
            set { _databaseID = value; }
        }
 
        /// <summary>
        /// Gets or sets a DatabaseName.
        /// Database name
        /// </summary>
        public string DatabaseName
        {
            get { return _databaseName; }
            set { _databaseName = value; }
        }
 
#endregion
#region Object Definition Properties
 
        /// <summary>
        /// Gets or sets a SnapshotIsolationState.
        /// Snapshot isolation option
        ///   0: OFF
        ///   1: ON
        ///   2: IN_TRANSITION TO OFF
        ///   3: IN_TRANSITION TO ON
        /// </summary>
        public byte SnapshotIsolationState
        {
            get { return _snapshotIsolationState; }
            set { _snapshotIsolationState = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsReadCommittedSnapshotOn.
        /// Is read committed snapshot on
        /// </summary>
        public bool IsReadCommittedSnapshotOn
        {
            get { return _isReadCommittedSnapshotOn; }
            set { _isReadCommittedSnapshotOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a RecoveryModel.
        /// Recovery model
        /// </summary>
        public byte RecoveryModel
        {
            get { return _recoveryModel; }
            set { _recoveryModel = value; }
        }
 
        /// <summary>
        /// Gets or sets a PageVerifyOption.
        /// Page verify option
        /// </summary>
        public byte PageVerifyOption
        {
            get { return _pageVerifyOption; }
            set { _pageVerifyOption = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAutoCloseOn.
        /// Is auto close on
        /// </summary>
        public bool IsAutoCloseOn
        {
            get { return _isAutoCloseOn; }
            set { _isAutoCloseOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAutoShrinkOn.
        /// Is auto shrink on
        /// </summary>
        public bool IsAutoShrinkOn
        {
            get { return _isAutoShrinkOn; }
            set { _isAutoShrinkOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAutoCreateStatsOn.
        /// Is auto create stats on
        /// </summary>
        public bool IsAutoCreateStatsOn
        {
            get { return _isAutoCreateStatsOn; }
            set { _isAutoCreateStatsOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAutoUpdateStatsOn.
        /// Is auto update stats on
        /// </summary>
        public bool IsAutoUpdateStatsOn
        {
            get { return _isAutoUpdateStatsOn; }
            set { _isAutoUpdateStatsOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAutoUpdateStatsAsyncOn.
        /// Is auto update stats async on
        /// </summary>
        public bool IsAutoUpdateStatsAsyncOn
        {
            get { return _isAutoUpdateStatsAsyncOn; }
            set { _isAutoUpdateStatsAsyncOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAnsiNullDefaultOn.
        /// Is ansi NULL default on
        /// </summary>
        public bool IsAnsiNullDefaultOn
        {
            get { return _isAnsiNullDefaultOn; }
            set { _isAnsiNullDefaultOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAnsiNullsOn.
        /// Is ansi NULLS on
        /// </summary>
        public bool IsAnsiNullsOn
        {
            get { return _isAnsiNullsOn; }
            set { _isAnsiNullsOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAnsiPaddingOn.
        /// Is ansi padding on
        /// </summary>
        public bool IsAnsiPaddingOn
        {
            get { return _isAnsiPaddingOn; }
            set { _isAnsiPaddingOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsAnsiWarningsOn.
        /// Is ansi warnings on
        /// </summary>
        public bool IsAnsiWarningsOn
        {
            get { return _isAnsiWarningsOn; }
            set { _isAnsiWarningsOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsArithabortOn.
        /// Is arithabort on
        /// </summary>
        public bool IsArithabortOn
        {
            get { return _isArithabortOn; }
            set { _isArithabortOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsConcatNullYieldsNullOn.
        /// Is concat NULL yields NULL on
        /// </summary>
        public bool IsConcatNullYieldsNullOn
        {
            get { return _isConcatNullYieldsNullOn; }
            set { _isConcatNullYieldsNullOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsNumericRoundabortOn.
        /// Is numeric roundabort on
        /// </summary>
        public bool IsNumericRoundabortOn
        {
            get { return _isNumericRoundabortOn; }
            set { _isNumericRoundabortOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsQuotedIdentifierOn.
        /// Is quoted identifier on
        /// </summary>
        public bool IsQuotedIdentifierOn
        {
            get { return _isQuotedIdentifierOn; }
            set { _isQuotedIdentifierOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsRecursiveTriggersOn.
        /// Is recursive triggers on
        /// </summary>
        public bool IsRecursiveTriggersOn
        {
            get { return _isRecursiveTriggersOn; }
            set { _isRecursiveTriggersOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsCursorCloseOnCommitOn.
        /// Is cursor close on commit on
        /// </summary>
        public bool IsCursorCloseOnCommitOn
        {
            get { return _isCursorCloseOnCommitOn; }
            set { _isCursorCloseOnCommitOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsLocalCursorDefault.
        /// Is local cursor default
        /// </summary>
        public bool IsLocalCursorDefault
        {
            get { return _isLocalCursorDefault; }
            set { _isLocalCursorDefault = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsTrustworthyOn.
        /// Is trustworthy on
        /// </summary>
        public bool IsTrustworthyOn
        {
            get { return _isTrustworthyOn; }
            set { _isTrustworthyOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsDbChainingOn.
        /// Is DB chaining on
        /// </summary>
        public bool IsDbChainingOn
        {
            get { return _isDbChainingOn; }
            set { _isDbChainingOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsParameterizationForced.
        /// Is parameterization forced
        /// </summary>
        public bool IsParameterizationForced
        {
            get { return _isParameterizationForced; }
            set { _isParameterizationForced = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsBrokerEnabled.
        /// Is broker enabled
        /// </summary>
        public bool IsBrokerEnabled
        {
            get { return _isBrokerEnabled; }
            set { _isBrokerEnabled = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsDateCorrelationOn.
        /// Is date correlation on
        /// </summary>
        public bool IsDateCorrelationOn
        {
            get { return _isDateCorrelationOn; }
            set { _isDateCorrelationOn = value; }
        }
 
        /// <summary>
        /// Gets or sets a IsHonorBrokerPriorityOn.
        /// Is honor broker priority on
        /// </summary>
        public bool IsHonorBrokerPriorityOn
        {
            get { return _isHonorBrokerPriorityOn; }
            set { _isHonorBrokerPriorityOn = value; }
        }
 
#endregion
        /// <summary>
        /// Initializes a new instance of the <see cref="SysDatabaseProperty"/> class.
        /// </summary>
        public SysDatabaseProperty()
        {
        }
 
 
        #region Cloning Support
        /// <summary>
        /// Initializes a new instance of the <see cref="SysDatabaseProperty"/> class.
        /// </summary>
        /// <param name="SourceObject">An object to be cloned.</param>
        public SysDatabaseProperty(SysDatabaseProperty SourceObject)
        {
            Container = SourceObject.Container;
            _databaseID = SourceObject.DatabaseID;
            _databaseName = SourceObject.DatabaseName;
            _snapshotIsolationState = SourceObject.SnapshotIsolationState;
            _isReadCommittedSnapshotOn = SourceObject.IsReadCommittedSnapshotOn;
            _recoveryModel = SourceObject.RecoveryModel;
            _pageVerifyOption = SourceObject.PageVerifyOption;
            _isAutoCloseOn = SourceObject.IsAutoCloseOn;
            _isAutoShrinkOn = SourceObject.IsAutoShrinkOn;
            _isAutoCreateStatsOn = SourceObject.IsAutoCreateStatsOn;
            _isAutoUpdateStatsOn = SourceObject.IsAutoUpdateStatsOn;
            _isAutoUpdateStatsAsyncOn = SourceObject.IsAutoUpdateStatsAsyncOn;
            _isAnsiNullDefaultOn = SourceObject.IsAnsiNullDefaultOn;
            _isAnsiNullsOn = SourceObject.IsAnsiNullsOn;
            _isAnsiPaddingOn = SourceObject.IsAnsiPaddingOn;
            _isAnsiWarningsOn = SourceObject.IsAnsiWarningsOn;
            _isArithabortOn = SourceObject.IsArithabortOn;
            _isConcatNullYieldsNullOn = SourceObject.IsConcatNullYieldsNullOn;
            _isNumericRoundabortOn = SourceObject.IsNumericRoundabortOn;
            _isQuotedIdentifierOn = SourceObject.IsQuotedIdentifierOn;
            _isRecursiveTriggersOn = SourceObject.IsRecursiveTriggersOn;
            _isCursorCloseOnCommitOn = SourceObject.IsCursorCloseOnCommitOn;
            _isLocalCursorDefault = SourceObject.IsLocalCursorDefault;
            _isTrustworthyOn = SourceObject.IsTrustworthyOn;
            _isDbChainingOn = SourceObject.IsDbChainingOn;
            _isParameterizationForced = SourceObject.IsParameterizationForced;
            _isBrokerEnabled = SourceObject.IsBrokerEnabled;
            _isDateCorrelationOn = SourceObject.IsDateCorrelationOn;
            _isHonorBrokerPriorityOn = SourceObject.IsHonorBrokerPriorityOn;
        }
        #endregion
 
        #region Private Fields
 
        private short _databaseID;
        private byte _snapshotIsolationState;
        private bool _isReadCommittedSnapshotOn;
        private byte _recoveryModel;
        private byte _pageVerifyOption;
        private bool _isAutoCloseOn;
        private bool _isAutoShrinkOn;
        private bool _isAutoCreateStatsOn;
        private bool _isAutoUpdateStatsOn;
        private bool _isAutoUpdateStatsAsyncOn;
        private bool _isAnsiNullDefaultOn;
        private bool _isAnsiNullsOn;
        private bool _isAnsiPaddingOn;
        private bool _isAnsiWarningsOn;
        private bool _isArithabortOn;
        private bool _isConcatNullYieldsNullOn;
        private bool _isNumericRoundabortOn;
        private bool _isQuotedIdentifierOn;
        private bool _isRecursiveTriggersOn;
        private bool _isCursorCloseOnCommitOn;
        private bool _isLocalCursorDefault;
        private bool _isTrustworthyOn;
        private bool _isDbChainingOn;
        private bool _isParameterizationForced;
        private bool _isBrokerEnabled;
        private bool _isDateCorrelationOn;
        private bool _isHonorBrokerPriorityOn;
        private string _databaseName = string.Empty;
 
        #endregion
 
        #region Construction From Database
 
        private SysDatabaseProperty(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }
 
        /// <summary>
        /// Populates instance of the object from a database
        /// datareader. To ensure consistent property maps, reader
        /// must return properties in the order given in the object.
        /// </summary>
        /// <param name="dataReader">Data reader.</param>
        public override bool FromDataReader(IDataReader dataReader)
        {
            // Populate the Database ID Property
            if (!dataReader.IsDBNull(0)) _databaseID = dataReader.GetInt16(0);
            // Populate the Database Name Property
            if (!dataReader.IsDBNull(1)) _databaseName = dataReader.GetString(1);
            // Populate the Snapshot Isolation State Property
            if (!dataReader.IsDBNull(2)) _snapshotIsolationState = dataReader.GetByte(2);
            // Populate the Is Read Committed Snapshot On Property
            if (!dataReader.IsDBNull(3)) _isReadCommittedSnapshotOn = dataReader.GetBoolean(3);
            // Populate the Recovery Model Property
            if (!dataReader.IsDBNull(4)) _recoveryModel = dataReader.GetByte(4);
            // Populate the Page Verify Option Property
            if (!dataReader.IsDBNull(5)) _pageVerifyOption = dataReader.GetByte(5);
            // Populate the Is Auto Close On Property
            if (!dataReader.IsDBNull(6)) _isAutoCloseOn = dataReader.GetBoolean(6);
            // Populate the Is Auto Shrink On Property
            if (!dataReader.IsDBNull(7)) _isAutoShrinkOn = dataReader.GetBoolean(7);
            // Populate the Is Auto Create Stats On Property
            if (!dataReader.IsDBNull(8)) _isAutoCreateStatsOn = dataReader.GetBoolean(8);
            // Populate the Is Auto Update Stats On Property
            if (!dataReader.IsDBNull(9)) _isAutoUpdateStatsOn = dataReader.GetBoolean(9);
            // Populate the Is Auto Update Stats Async On Property
            if (!dataReader.IsDBNull(10)) _isAutoUpdateStatsAsyncOn = dataReader.GetBoolean(10);
            // Populate the Is Ansi Null Default On Property
            if (!dataReader.IsDBNull(11)) _isAnsiNullDefaultOn = dataReader.GetBoolean(11);
            // Populate the Is Ansi Nulls On Property
            if (!dataReader.IsDBNull(12)) _isAnsiNullsOn = dataReader.GetBoolean(12);
            // Populate the Is Ansi Padding On Property
            if (!dataReader.IsDBNull(13)) _isAnsiPaddingOn = dataReader.GetBoolean(13);
            // Populate the Is Ansi Warnings On Property
            if (!dataReader.IsDBNull(14)) _isAnsiWarningsOn = dataReader.GetBoolean(14);
            // Populate the Is Arithabort On Property
            if (!dataReader.IsDBNull(15)) _isArithabortOn = dataReader.GetBoolean(15);
            // Populate the Is Concat Null Yields Null On Property
            if (!dataReader.IsDBNull(16)) _isConcatNullYieldsNullOn = dataReader.GetBoolean(16);
            // Populate the Is Numeric Roundabort On Property
            if (!dataReader.IsDBNull(17)) _isNumericRoundabortOn = dataReader.GetBoolean(17);
            // Populate the Is Quoted Identifier On Property
            if (!dataReader.IsDBNull(18)) _isQuotedIdentifierOn = dataReader.GetBoolean(18);
            // Populate the Is Recursive Triggers On Property
            if (!dataReader.IsDBNull(19)) _isRecursiveTriggersOn = dataReader.GetBoolean(19);
            // Populate the Is Cursor Close On Commit On Property
            if (!dataReader.IsDBNull(20)) _isCursorCloseOnCommitOn = dataReader.GetBoolean(20);
            // Populate the Is Local Cursor Default Property
            if (!dataReader.IsDBNull(21)) _isLocalCursorDefault = dataReader.GetBoolean(21);
            // Populate the Is Trustworthy On Property
            if (!dataReader.IsDBNull(22)) _isTrustworthyOn = dataReader.GetBoolean(22);
            // Populate the Is Db Chaining On Property
            if (!dataReader.IsDBNull(23)) _isDbChainingOn = dataReader.GetBoolean(23);
            // Populate the Is Parameterization Forced Property
            if (!dataReader.IsDBNull(24)) _isParameterizationForced = dataReader.GetBoolean(24);
            // Populate the Is Broker Enabled Property
            if (!dataReader.IsDBNull(25)) _isBrokerEnabled = dataReader.GetBoolean(25);
            // Populate the Is Date Correlation On Property
            if (!dataReader.IsDBNull(26)) _isDateCorrelationOn = dataReader.GetBoolean(26);
            // Populate the Is Honor Broker Priority On Property
            if (!dataReader.IsDBNull(27)) _isHonorBrokerPriorityOn = dataReader.GetBoolean(27);
            return !(dataReader.Read());
        }
        #endregion
 
        #region Execution
        /// <summary>
        /// Compares the current instance of the object with another entry.
        /// </summary>
        /// <param name="entry">The entry to compare against.</param>
        /// <param name="options">The options used for comparing the entries.</param>
        /// <param name="additionalDifferences">Additional schema differences system can populate and return.</param>
        /// <param name="differenceFields">An array of managed object fields with their values</param>
        /// <returns><c>true</c> if the entries are equal; otherwise, the method returns <c>false</c>.</returns>
        public override bool IsEqualTo(SysEntry entry,
            ComparisonOptions options, IList<SchemaDifference> additionalDifferences,
            out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysDatabaseProperty))
            {
                differenceFields = null;
                return false;
            }
 
            SysDatabaseProperty typedEntry = entry as SysDatabaseProperty;
 
            List<SchemaDifferenceField> diffFields = null;
            bool isEqual = true;
 
            // check all main fields
#pragma warning disable 1718
            if (_snapshotIsolationState != typedEntry._snapshotIsolationState)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"SnapshotIsolationState", @"snapshot_isolation_state",
                                   _snapshotIsolationState.ToString(), typedEntry._snapshotIsolationState.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isReadCommittedSnapshotOn != typedEntry._isReadCommittedSnapshotOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsReadCommittedSnapshotOn", @"is_read_committed_snapshot_on",
                                   _isReadCommittedSnapshotOn.ToString(), typedEntry._isReadCommittedSnapshotOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_recoveryModel != typedEntry._recoveryModel)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"RecoveryModel", @"recovery_model",
                                   _recoveryModel.ToString(), typedEntry._recoveryModel.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_pageVerifyOption != typedEntry._pageVerifyOption)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"PageVerifyOption", @"page_verify_option",
                                   _pageVerifyOption.ToString(), typedEntry._pageVerifyOption.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isAutoCloseOn != typedEntry._isAutoCloseOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAutoCloseOn", @"is_auto_close_on",
                                   _isAutoCloseOn.ToString(), typedEntry._isAutoCloseOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isAutoShrinkOn != typedEntry._isAutoShrinkOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAutoShrinkOn", @"is_auto_shrink_on",
                                   _isAutoShrinkOn.ToString(), typedEntry._isAutoShrinkOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isAutoCreateStatsOn != typedEntry._isAutoCreateStatsOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAutoCreateStatsOn", @"is_auto_create_stats_on",
                                   _isAutoCreateStatsOn.ToString(), typedEntry._isAutoCreateStatsOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isAutoUpdateStatsOn != typedEntry._isAutoUpdateStatsOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAutoUpdateStatsOn", @"is_auto_update_stats_on",
                                   _isAutoUpdateStatsOn.ToString(), typedEntry._isAutoUpdateStatsOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isAutoUpdateStatsAsyncOn != typedEntry._isAutoUpdateStatsAsyncOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAutoUpdateStatsAsyncOn", @"is_auto_update_stats_async_on",
                                   _isAutoUpdateStatsAsyncOn.ToString(), typedEntry._isAutoUpdateStatsAsyncOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isAnsiNullDefaultOn != typedEntry._isAnsiNullDefaultOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAnsiNullDefaultOn", @"is_ansi_null_default_on",
                                   _isAnsiNullDefaultOn.ToString(), typedEntry._isAnsiNullDefaultOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (!options.IgnoreAnsiNulls && _isAnsiNullsOn != typedEntry._isAnsiNullsOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAnsiNullsOn", @"is_ansi_nulls_on",
                                   _isAnsiNullsOn.ToString(), typedEntry._isAnsiNullsOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isAnsiPaddingOn != typedEntry._isAnsiPaddingOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAnsiPaddingOn", @"is_ansi_padding_on",
                                   _isAnsiPaddingOn.ToString(), typedEntry._isAnsiPaddingOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isAnsiWarningsOn != typedEntry._isAnsiWarningsOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsAnsiWarningsOn", @"is_ansi_warnings_on",
                                   _isAnsiWarningsOn.ToString(), typedEntry._isAnsiWarningsOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isArithabortOn != typedEntry._isArithabortOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsArithabortOn", @"is_arithabort_on",
                                   _isArithabortOn.ToString(), typedEntry._isArithabortOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isConcatNullYieldsNullOn != typedEntry._isConcatNullYieldsNullOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsConcatNullYieldsNullOn", @"is_concat_null_yields_null_on",
                                   _isConcatNullYieldsNullOn.ToString(), typedEntry._isConcatNullYieldsNullOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isNumericRoundabortOn != typedEntry._isNumericRoundabortOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsNumericRoundabortOn", @"is_numeric_roundabort_on",
                                   _isNumericRoundabortOn.ToString(), typedEntry._isNumericRoundabortOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (!options.IgnoreQuotedIdentifier && _isQuotedIdentifierOn != typedEntry._isQuotedIdentifierOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsQuotedIdentifierOn", @"is_quoted_identifier_on",
                                   _isQuotedIdentifierOn.ToString(), typedEntry._isQuotedIdentifierOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isRecursiveTriggersOn != typedEntry._isRecursiveTriggersOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsRecursiveTriggersOn", @"is_recursive_triggers_on",
                                   _isRecursiveTriggersOn.ToString(), typedEntry._isRecursiveTriggersOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isCursorCloseOnCommitOn != typedEntry._isCursorCloseOnCommitOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsCursorCloseOnCommitOn", @"is_cursor_close_on_commit_on",
                                   _isCursorCloseOnCommitOn.ToString(), typedEntry._isCursorCloseOnCommitOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isLocalCursorDefault != typedEntry._isLocalCursorDefault)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsLocalCursorDefault", @"is_local_cursor_default",
                                   _isLocalCursorDefault.ToString(), typedEntry._isLocalCursorDefault.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isTrustworthyOn != typedEntry._isTrustworthyOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsTrustworthyOn", @"is_trustworthy_on",
                                   _isTrustworthyOn.ToString(), typedEntry._isTrustworthyOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isDbChainingOn != typedEntry._isDbChainingOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsDbChainingOn", @"is_db_chaining_on",
                                   _isDbChainingOn.ToString(), typedEntry._isDbChainingOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isParameterizationForced != typedEntry._isParameterizationForced)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsParameterizationForced", @"is_parameterization_forced",
                                   _isParameterizationForced.ToString(), typedEntry._isParameterizationForced.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isBrokerEnabled != typedEntry._isBrokerEnabled)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsBrokerEnabled", @"is_broker_enabled",
                                   _isBrokerEnabled.ToString(), typedEntry._isBrokerEnabled.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isDateCorrelationOn != typedEntry._isDateCorrelationOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsDateCorrelationOn", @"is_date_correlation_on",
                                   _isDateCorrelationOn.ToString(), typedEntry._isDateCorrelationOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
 
            // check all main fields
#pragma warning disable 1718
            if (_isHonorBrokerPriorityOn != typedEntry._isHonorBrokerPriorityOn)
            {
                if (diffFields == null)
                    diffFields = new List<SchemaDifferenceField>();
                diffFields.Add(new SchemaDifferenceField(
                                   @"IsHonorBrokerPriorityOn", @"is_honor_broker_priority_on",
                                   _isHonorBrokerPriorityOn.ToString(), typedEntry._isHonorBrokerPriorityOn.ToString(),
                                   FieldDifferenceType.MainEntry));
                isEqual = false;
            }
            differenceFields = diffFields;
            return isEqual;
        }
#pragma warning restore 1718
        #endregion
 
        #region SchemaEntry Implementation
 
        /// <summary>
        /// Gets the objects referenced by this instance.
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                return new List<SysEntry>();
            }
        }
 
        /// <summary>
        /// A child of a database object has a reference to its parent object
        /// this represents it.
        /// </summary>
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get { return null; }
        }
 
        /// <summary>
        /// Gets the ObjectId of the object. This ID is always local to the current database.
        /// ObjectId is NOT consistent across databases.
        /// </summary>
        [XmlIgnore]
        public override int ObjectMajorId
        {
            get { return _databaseID; }
        }
 
        /// <summary>
        /// Gets the ObjectId of the object. This ID is always local to the current database.
        /// ObjectId is NOT consistent across databases.
        /// </summary>
        [XmlIgnore]
        public override int ObjectMinorId
        {
            get { return 0; }
        }
 
        /// <summary>
        /// Gets the name of the generic object.
        /// </summary>
        /// <value>The name of the generic object.</value>
        [XmlIgnore]
        public override string ObjectName
        {
            get { return _databaseName; }
        }
 
        /// <summary>
        /// Gets ObjectId of the parent object if attached to one, otherwise 0
        /// </summary>
        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get { return 0; }
        }
        /// <summary>
        /// Gets the SchemaId this object is contained within if applicable.
        /// </summary>
        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get { return 0; }
        }
        /// <summary>
        /// Gets a value representing the principal ownership of the object type.
        /// When applied to a principal, this value is 0.
        /// </summary>
        [XmlIgnore]
        public override int ObjectPrincipalId
        {
            get { return 0; }
        }
 
        /// <summary>
        /// Gets the basic class of the object.
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.None; }
        }
 
        /// <summary>
        /// Gets the sub class of the object.
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.DatabaseProperty; }
        }
 
        /// <summary>
        /// Gets the minimum server version the entry is valid for.
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }
 
 
        /// <summary>
        /// Returns a value indicating whether the object can be scripted within a transaction boundary.
        /// </summary>
        /// <param name="serverVersion">The database version the script will run on.</param>
        /// <returns>
        /// A value indicating whether the object can be scripted within a transaction boundary.
        /// </returns>
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return false;
        }
 
 
        /// <summary>
        /// Returns a value indicating where in an overall SQL script this object requires it's SQL to be executed.
        /// </summary>
        /// <param name="generationType">Represents the type of script being generated for this object.</param>
        /// <returns>
        /// A value indicating where in an overall SQL script this object requires it's SQL to be executed.
        /// </returns>
        public override NonTransactableItemPosition NonTransactablePosition(ScriptGenerationType generationType)
        {
            return NonTransactableItemPosition.Before;
        }
 
        /// <summary>
        /// Gets a description of what makes this item non-transactable.
        /// </summary>
        [XmlIgnore]
        public override string NonTransactableDescription
        {
            get { return "Database options cannot be modified within a transaction."; }
        }
 
        /// <summary>
        /// Gets a value indicating whether an object requires dependency checking.
        /// </summary>
        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get { return false; }
        }
 
        /// <summary>
        /// Gets the representative noun for an object (e.g. "view", "user").
        /// </summary>
        /// <value>
        /// The noun representing the object.
        /// </value>
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return "Database Property"; }
        }
 
        /// <summary>
        /// Gets the representative plural for an object (e.g. "views", "users").
        /// </summary>
        /// <value>
        /// The noun representing the object.
        /// </value>
        [XmlIgnore]
        public override string RepresentativePlural
        {
            get { return "Database Properties"; }
        }
 
        /// <summary>
        /// Gets a 16px image representing the object.
        /// </summary>
        /// <value>The icon.</value>
        [XmlIgnore]
        public override System.Drawing.Image Icon
        {
            get { return UI.SysDatabaseProperty; }
        }
 
 
        /// <summary>
        /// Gets a value indicating whether this database object can be compared and synchronized or not.
        /// </summary>
        [XmlIgnore]
        public override bool IsComparable
        {
            get { return true; }
        }
 
        /// <summary>
        /// Gets a value indicating whether this type of database object has an owner.
        /// </summary>
        [XmlIgnore]
        public override bool HasOwner
        {
            get { return false; }
        }
 
        /// <summary>
        /// Gets a value indicating whether this type of database object has a schema.
        /// </summary>
        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get { return false; }
        }
 
        #region Scripting Methods
 
        /// <summary>
        /// Generates a script representing this object.
        /// </summary>
        /// <param name="generationType">The type of script to generate.</param>
        /// <param name="options">GenerationOptions.</param>
        /// <param name="serverVersion">The version of server the script will run against.</param>
        /// <returns>A ScriptStorage structure containing the created script.</returns>
        [Localizable(false)]
        public override ScriptStorage Script(ScriptGenerationType generationType,
            GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new System.ArgumentException(@"Options must be a valid GenerationOptions structure", @"options");
            }
 
            List<string> sqlLines = new List<string>(20);
            List<ScriptGenerationWarning> sqlWarnings = new List<ScriptGenerationWarning>(0);
 
            SysDatabaseProperty equivDbProperties = null;
            if (EquivalentObject is SysDatabaseProperty && generationType == ScriptGenerationType.Alter)
                equivDbProperties = (SysDatabaseProperty)EquivalentObject;
 
 
 
            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    break;
                default:
 
                    // Only support snapshot isolation if server is 2005 or higher [See SQLDMO]
                    if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
                    {
                        if (equivDbProperties == null || _snapshotIsolationState != equivDbProperties._snapshotIsolationState)
                        {
                            bool isEnabled = (_snapshotIsolationState == 1 || _snapshotIsolationState == 3);
                            sqlLines.Add(GetOptionSql(@"ALLOW_SNAPSHOT_ISOLATION", isEnabled));
                        }
 
                        if (equivDbProperties == null || _isReadCommittedSnapshotOn != equivDbProperties._isReadCommittedSnapshotOn)
                        {
                            sqlLines.Add(GetOptionSql(@"READ_COMMITTED_SNAPSHOT", _isReadCommittedSnapshotOn));
                        }
                    } // End Check Supports Snapshot Isolation
 
                    if (equivDbProperties == null || _recoveryModel != equivDbProperties._recoveryModel)
                    {
                        string recoveryModelText = @"FULL";
                        switch (_recoveryModel)
                        {
                            case 2:
                                recoveryModelText = @"BULK_LOGGED";
                                break;
                            case 3:
                                recoveryModelText = @"SIMPLE";
                                break;
                        } // End Recovery Model Check
 
                        sqlLines.Add(GetOptionSql(@"RECOVERY", recoveryModelText));
                    }
 
                    if (equivDbProperties == null || _pageVerifyOption != equivDbProperties._pageVerifyOption)
                    {
                        // Support Torn Pages and Check Sum Options
                        if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
                        {
                            string pageVerifyText = @"CHECKSUM";
                            switch (_pageVerifyOption)
                            {
                                case 0:
                                    pageVerifyText = @"NONE";
                                    break;
                                case 1:
                                    pageVerifyText = @"TORN_PAGE_DETECTION";
                                    break;
                            }
                            sqlLines.Add(GetOptionSql(@"PAGE_VERIFY", pageVerifyText));
                        }
                        else
                        {
                            sqlLines.Add(GetOptionSql(@"TORN_PAGE_DETECTION", (_pageVerifyOption != 0)));
                        }
                    } // End Page Verify Options Generation
 
                    if (equivDbProperties == null || _isAutoCloseOn != equivDbProperties._isAutoCloseOn)
                    {
                        sqlLines.Add(GetOptionSql(@"AUTO_CLOSE", _isAutoCloseOn));
                    } // End Auto Close Options Generation
 
                    if (equivDbProperties == null || _isAutoShrinkOn != equivDbProperties._isAutoShrinkOn)
                    {
                        sqlLines.Add(GetOptionSql(@"AUTO_SHRINK", _isAutoShrinkOn));
                    } // End Auto Shrink Options Generation
 
                    if (equivDbProperties == null || _isAutoCreateStatsOn != equivDbProperties._isAutoCreateStatsOn)
                    {
                        sqlLines.Add(GetOptionSql(@"AUTO_CREATE_STATISTICS", _isAutoCreateStatsOn));
                    } // End Auto Create Stats Options Generation
 
                    if (equivDbProperties == null || _isAutoUpdateStatsOn != equivDbProperties._isAutoUpdateStatsOn)
                    {
                        sqlLines.Add(GetOptionSql(@"AUTO_UPDATE_STATISTICS", _isAutoUpdateStatsOn));
                    } // End Auto Generate Update Stats Options Generation
 
                    if (equivDbProperties == null || _isAutoUpdateStatsAsyncOn != equivDbProperties._isAutoUpdateStatsAsyncOn)
                    {
                        // 2005 or Higher Support Only
                        if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
                        {
                            sqlLines.Add(GetOptionSql(@"AUTO_UPDATE_STATISTICS_ASYNC", _isAutoUpdateStatsAsyncOn));
                        }
                    } // End Auto Update Stats Async Options Generation
 
                    if (equivDbProperties == null || _isAnsiNullDefaultOn != equivDbProperties._isAnsiNullDefaultOn)
                    {
                        sqlLines.Add(GetOptionSql(@"ANSI_NULL_DEFAULT", _isAnsiNullDefaultOn));
                    } // End Ansi Null Default Options Generation
 
                    if (equivDbProperties == null || _isAnsiNullsOn != equivDbProperties._isAnsiNullsOn)
                    {
                        sqlLines.Add(GetOptionSql(@"ANSI_NULLS", _isAnsiNullsOn));
                    } // End Ansi Nulls Options Generation
 
                    if (equivDbProperties == null || _isAnsiPaddingOn != equivDbProperties._isAnsiPaddingOn)
                    {
                        sqlLines.Add(GetOptionSql(@"ANSI_PADDING", _isAnsiPaddingOn));
                    } // End Ansi Padding Options Generation
 
                    if (equivDbProperties == null || _isAnsiWarningsOn != equivDbProperties._isAnsiWarningsOn)
                    {
                        sqlLines.Add(GetOptionSql(@"ANSI_WARNINGS", _isAnsiWarningsOn));
                    } // End Ansi Warnings Options Generation
 
                    if (equivDbProperties == null || _isArithabortOn != equivDbProperties._isArithabortOn)
                    {
                        sqlLines.Add(GetOptionSql(@"ARITHABORT", _isArithabortOn));
                    } // End Arith Abort Options Generation
 
                    if (equivDbProperties == null || _isConcatNullYieldsNullOn != equivDbProperties._isConcatNullYieldsNullOn)
                    {
                        sqlLines.Add(GetOptionSql(@"CONCAT_NULL_YIELDS_NULL", _isConcatNullYieldsNullOn));
                    } // End Concat NULL Yields NULL Options Generation
 
                    if (equivDbProperties == null || _isNumericRoundabortOn != equivDbProperties._isNumericRoundabortOn)
                    {
                        sqlLines.Add(GetOptionSql(@"NUMERIC_ROUNDABORT", _isNumericRoundabortOn));
                    } // End Numeric Roundabort Options Generation
 
                    if (equivDbProperties == null || _isQuotedIdentifierOn != equivDbProperties._isQuotedIdentifierOn)
                    {
                        sqlLines.Add(GetOptionSql(@"QUOTED_IDENTIFIER", _isQuotedIdentifierOn));
                    } // End Quoted Identifier Options Generation
 
                    if (equivDbProperties == null || _isRecursiveTriggersOn != equivDbProperties._isRecursiveTriggersOn)
                    {
                        sqlLines.Add(GetOptionSql(@"RECURSIVE_TRIGGERS", _isRecursiveTriggersOn));
                    } // End Recursive Triggers Options Generation
 
                    if (equivDbProperties == null || _isCursorCloseOnCommitOn != equivDbProperties._isCursorCloseOnCommitOn)
                    {
                        sqlLines.Add(GetOptionSql(@"CURSOR_CLOSE_ON_COMMIT", _isCursorCloseOnCommitOn));
                    } // End Cursor Close On Commit Options Generation
 
                    if (equivDbProperties == null || _isLocalCursorDefault != equivDbProperties._isLocalCursorDefault)
                    {
                        sqlLines.Add(GetOptionSql(@"CURSOR_DEFAULT", _isLocalCursorDefault ? @"LOCAL" : @"GLOBAL"));
                    } // End Cursor Default Options Generation
 
                    // Support Trustworthy Option Only in 2005 or Higher
                    if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
                    {
                        if (equivDbProperties == null || _isTrustworthyOn != equivDbProperties._isTrustworthyOn)
                        {
                            sqlLines.Add(GetOptionSql(@"TRUSTWORTHY", _isTrustworthyOn));
                        } // End Trustworthy Options Generation
 
                        if (equivDbProperties == null || _isDbChainingOn != equivDbProperties._isDbChainingOn)
                        {
                            sqlLines.Add(GetOptionSql(@"DB_CHAINING", _isDbChainingOn));
                        } // End DB Chaining Options
 
                        if (equivDbProperties == null || _isParameterizationForced != equivDbProperties._isParameterizationForced)
                        {
                            sqlLines.Add(GetOptionSql(@"PARAMETERIZATION", _isParameterizationForced ? @"FORCED" : @"SIMPLE"));
                        } // End Parameterization SQL
                    } // End Support Trustworthy, DB Chaining and Parameterization Options
 
                    if (equivDbProperties == null || _isBrokerEnabled != equivDbProperties._isBrokerEnabled)
                    {
                        sqlLines.Add(GetOptionSql(_isBrokerEnabled ? @"ENABLE_BROKER" : @"DISABLE_BROKER", null));
                    } // End Broker SQL
 
                    if (equivDbProperties == null || _isDateCorrelationOn != equivDbProperties._isDateCorrelationOn)
                    {
                        sqlLines.Add(GetOptionSql(@"DATE_CORRELATION_OPTIMIZATION", _isDateCorrelationOn));
                    } // End Date Correlation Options Generation
 
                    if (equivDbProperties == null || _isHonorBrokerPriorityOn != equivDbProperties._isHonorBrokerPriorityOn)
                    {
                        // 2008 or Higher Support Only
                        if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2008))
                        {
                            sqlLines.Add(GetOptionSql(@"HONOR_BROKER_PRIORITY", _isHonorBrokerPriorityOn));
                        }
                    } // End Honor Broker Priority Options Generation
                    break;
            }
            return new ScriptStorage(sqlLines, sqlWarnings, this, serverVersion, generationType);
        }
 
        [Localizable(false)]
        private static string GetOptionSql(string optionName, bool optionValue)
        {
            return GetOptionSql(optionName, optionValue ? @"ON" : @"OFF");
        }
 
        private static string GetOptionSql(string optionName, string optionValue = null)
        {
            System.Text.StringBuilder sql = new System.Text.StringBuilder(8*32);
            sql.AppendLine(@"DECLARE @sql nvarchar(4000)");
            sql.Append(@"SET @sql = 'ALTER DATABASE ' + QUOTENAME(DB_NAME()) + ' SET ");
            sql.Append(optionName);
            if (!string.IsNullOrEmpty(optionValue))
            {
                sql.Append(@" ");
                sql.Append(optionValue);
            }
            sql.AppendLine(@"'");
            sql.AppendLine(@"EXEC (@sql);");
            return sql.ToString();
        }
 
        /// <summary>
        /// Generates a SQL Query string used to check for the presence of an entry on the server.
        /// </summary>
        /// <param name="serverVersion">The version of the server the script will run against.</param>
        /// <returns>
        /// A SQL Query string powered by SELECT EXISTS(...).
        /// </returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            return string.Empty;
        }
        #endregion
 
        #endregion
 
        #region ISupportsVersioning Members
 
        /// <summary>
        /// Gets the version of server this feature was introduced in as the minimum compatibility level.
        /// </summary>
        /// <value>The compatibility level.</value>
        [XmlIgnore]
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
