/*
 * Models one database table inside a data generation setup: its columns, the data generators those
 * columns draw values from, the foreign keys that link its columns to other tables, and settings
 * such as row count, batch size and an optional seed. The table watches its column collection and
 * each column's property changes to keep three derived flags current: missing outputs, invalid
 * column settings and an unsupported schema. FromXElement and ToXElement move all of this to and
 * from a "Table" XML element. Passing a solution lets loading reuse the solution's generators and
 * resolve foreign keys, and lets saving leave out generators the solution already lists. Merge
 * copies settings and generator choices from another table onto columns matched by name and data
 * type.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Factories;
using GarbeNix.DataGeneration.Models.DataGenerationDataSources;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Models
{
    /// <summary>
    /// The debugger shows the schema-qualified name, so a table appears as, for example, "Table =
    /// dbo.Orders" in watch windows.
    /// </summary>
    [DebuggerDisplay("Table = {QualifiedTableName}")]
    public sealed class DataGenerationTable : IDataGenerationTable, INotifyPropertyChanged, IXElementSerializable
    {
        #region Constants

        /// <summary>
        /// These names are used as XML element and attribute names, and several also serve as the
        /// property name passed to RaisePropertyChanged, so renaming one changes both the saved
        /// format and the notifications.
        /// </summary>
        private const string BatchSizeAttributeName = "BatchSize";
        private const string ColumnsElementName = "Columns";
        private const string CreationDateAttributeName = "CreationDate";
        private const string DataGeneratorsElementName = "DataGenerators";
        private const string ForeignKeysElementName = "ForeignKeys";
        private const string GeneratorTypeIdAttributeName = "GeneratorTypeId";
        private const string IsTruncateDataAttributeName = "IsTruncateData";
        private const string IsUseExistingDataAttributeName = "IsUseExistingData";
        private const string ModifiedDateAttributeName = "ModifiedDate";
        private const string NumberOfRowsToGenerateAttributeName = "NumberOfRowsToGenerate";
        private const string ProviderIdAttributeName = "ProviderId";
        private const string SchemaNameAttributeName = "SchemaName";
        private const string TableElementName = "Table";
        private const string SeedAttributeName = "Seed";
        private const string TableNameAttributeName = "TableName";

        #endregion Constants

        #region Member Variables

        /// <summary>
        /// Owned column list; the constructor hooks its CollectionChanged event so every add or
        /// remove passes through ColumnsCollectionChanged.
        /// </summary>
        private readonly ObservableCollection<IDataGenerationColumn> _columns;

        /// <summary>
        /// Generators used by this table's columns; AddDataGenerator keeps references unique, while
        /// FromXElement adds to it directly.
        /// </summary>
        private readonly ObservableCollection<IDataGenerator> _dataGenerators;

        /// <summary>
        /// Foreign keys whose child column belongs to this table; AddForeignKey drops duplicates by
        /// schema, table and column names.
        /// </summary>
        private readonly ObservableCollection<IDataGenerationForeignKey> _foreignKeys;

        private int _batchSize;

        private DateTime _creationDate;

        /// <summary>
        /// Plain UI state flag; nothing in this class sets it apart from its own property.
        /// </summary>
        private bool _isBusy;

        /// <summary>
        /// Derived: true when some includable, included column has no DataGeneratorOutput.
        /// </summary>
        private bool _isColumnOutputsError;

        private bool _isProcessed;

        /// <summary>
        /// Derived by DetermineIfTableSchemaIsNotSupported whenever columns change.
        /// </summary>
        private bool _isTableSchemaNotSupported;

        private bool _isTruncateData;

        private bool _isUseExistingData;

        private DateTime _modifiedDate;

        private long _numberOfRowsToGenerate;

        private Guid _providerId;

        private string _schemaName;

        /// <summary>
        /// Set only by FromXElement; later steps of that load use it to look up shared generators
        /// and resolve foreign keys.
        /// </summary>
        private IDataGenerationSolution _solution;

        private string _tableName;

        /// <summary>
        /// Derived by DetermineIfInvalidColumnSettingsError from the columns' output settings.
        /// </summary>
        private bool _isInvalidColumnSettingsError;

        #endregion Member Variables

        #region Member Methods

        #region PropertyChangedEventHandler

        /// <summary>
        /// Recomputes only the derived flag affected by the changed column property, so the table's
        /// error state follows edits made on individual columns.
        /// </summary>
        private void ColumnOnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // An event without a property name carries nothing to act on, so it is ignored.
            if ((e == null) || (e.PropertyName == null))
            {
                return;
            }
            IDataGenerationColumn column = sender as IDataGenerationColumn;
            // Columns that were moved to another table or detached still have this handler
            // attached until removed, so events from a column whose ParentTable is not this table
            // are ignored.
            if ((column == null) || (column.ParentTable == null) || (column.ParentTable != this))
            {
                return;
            }
            switch (e.PropertyName)
            {
                case "DataGeneratorOutput":
                    // Any column that can and does take part in generation but has no output
                    // chosen puts the table into the outputs error state.
                    IsColumnOutputsError = Columns.Any(x => x.CanIncludeInDataGeneration && x.IsIncludedInDataGeneration && (x.DataGeneratorOutput == null));
                    break;

                // Toggling inclusion changes both which columns need an output and which columns
                // are checked for settings errors, so both flags are recomputed.
                case "IsIncludedInDataGeneration":
                    IsColumnOutputsError = Columns.Any(x => x.CanIncludeInDataGeneration && x.IsIncludedInDataGeneration && (x.DataGeneratorOutput == null));
                    DetermineIfInvalidColumnSettingsError();
                    break;

                case "IsSupportedDataType":
                    DetermineIfTableSchemaIsNotSupported();
                    break;

                case "IsErrorPresent":
                    DetermineIfInvalidColumnSettingsError();
                    break;
            }
        }

        #endregion PropertyChangedEventHandler

        #region Collection Event Handlers

        /// <summary>
        /// Subscribes to added columns and unsubscribes from removed ones, then recomputes all
        /// three derived flags, because any add or remove can change them.
        /// </summary>
        private void ColumnsCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            if (e == null)
            {
                return;
            }
            if (e.NewItems != null)
            {
                foreach (var newColumn in e.NewItems.OfType<IDataGenerationColumn>())
                {
                    newColumn.PropertyChanged += ColumnOnPropertyChanged;
                }
            }
            if (e.OldItems != null)
            {
                foreach (var oldColumn in e.OldItems.OfType<IDataGenerationColumn>())
                {
                    oldColumn.PropertyChanged -= ColumnOnPropertyChanged;
                    // A removed column is detached so its later events fail the ParentTable check
                    // in ColumnOnPropertyChanged.
                    oldColumn.ParentTable = null;
                }
            }
            IsColumnOutputsError = _columns.Any(x => x.CanIncludeInDataGeneration && x.IsIncludedInDataGeneration && (x.DataGeneratorOutput == null));
            DetermineIfInvalidColumnSettingsError();
            DetermineIfTableSchemaIsNotSupported();
        }

        #endregion Collection Event Handlers

        #region IDataGenerationTable Members

        /// <summary>
        /// Each column is given this table as its parent before it is added, so the add event
        /// subscribes it and its later property events pass the ParentTable check. Its generator is
        /// registered first, so DataGenerators already holds it when the flags are recomputed. A
        /// null sequence throws; a null element inside it is not checked.
        /// </summary>
        public void AddColumns(IEnumerable<IDataGenerationColumn> columns)
        {
            if (columns == null)
            {
                throw new ArgumentNullException("columns");
            }
            columns.Each(x =>
                       {
                           x.ParentTable = this;
                           if (x.DataGenerator != null)
                           {
                               // AddDataGenerator skips generators already present, so columns
                               // sharing one generator leave a single entry.
                               AddDataGenerator(x.DataGenerator);
                           }
                           _columns.Add(x);
                       });
        }

        /// <summary>
        /// Adds the generator only when the same reference is not already in DataGenerators, so
        /// repeated calls for columns sharing a generator are harmless; null throws.
        /// </summary>
        public void AddDataGenerator(IDataGenerator dataGenerator)
        {
            if (dataGenerator == null)
            {
                throw new ArgumentNullException("dataGenerator");
            }
            if (!DataGenerators.Contains(dataGenerator))
            {
                DataGenerators.Add(dataGenerator);
            }
        }

        /// <summary>
        /// Registers a foreign key on this table unless an equal one is already present. Two keys
        /// count as equal when child schema, child table, child column, parent schema, parent table
        /// and parent column names all match ignoring case.
        /// </summary>
        public void AddForeignKey(IDataGenerationForeignKey foreignKey)
        {
            if (foreignKey == null)
            {
                throw new ArgumentNullException("foreignKey");
            }
            // Each comparison needs both columns and both parent tables on both keys; if any of
            // those is null the entry does not count as a match, so a key with missing ends is
            // never seen as a duplicate by name.
            bool hasAlreadyBeenAdded = _foreignKeys.Any(
                    x =>
                        (x.ChildColumn != null) &&
                        (x.ChildColumn.ParentTable != null) &&
                        (foreignKey.ChildColumn != null) && 
                        (foreignKey.ChildColumn.ParentTable != null) &&
                        (x.ParentColumn != null) &&
                        (x.ParentColumn.ParentTable != null) &&
                        (foreignKey.ParentColumn != null) &&
                        (foreignKey.ParentColumn.ParentTable != null) &&
                        (string.Compare(x.ChildColumn.ParentTable.SchemaName, foreignKey.ChildColumn.ParentTable.SchemaName, StringComparison.OrdinalIgnoreCase) == 0) &&
                        (string.Compare(x.ChildColumn.ParentTable.TableName, foreignKey.ChildColumn.ParentTable.TableName, StringComparison.OrdinalIgnoreCase) == 0) &&
                        (string.Compare(x.ChildColumn.Name, foreignKey.ChildColumn.Name, StringComparison.OrdinalIgnoreCase) == 0) &&
                        (string.Compare(x.ParentColumn.ParentTable.SchemaName, foreignKey.ParentColumn.ParentTable.SchemaName, StringComparison.OrdinalIgnoreCase) == 0) &&
                        (string.Compare(x.ParentColumn.ParentTable.TableName, foreignKey.ParentColumn.ParentTable.TableName, StringComparison.OrdinalIgnoreCase) == 0) &&
                        (string.Compare(x.ParentColumn.Name, foreignKey.ParentColumn.Name, StringComparison.OrdinalIgnoreCase) == 0));

            // A key without a child column is never stored, and the same reference is never stored
            // twice even when its names could not be compared.
            if (!hasAlreadyBeenAdded && (foreignKey.ChildColumn != null) && !_foreignKeys.Contains(foreignKey))
            {
                // Marking the child column lets the column itself report that it is part of a
                // foreign key once the key is registered.
                foreignKey.ChildColumn.IsForeignKey = true;
                _foreignKeys.Add(foreignKey);
            }
        }

        /// <summary>
        /// Clears generator choices on every column before emptying the list, so outputs and
        /// generators are not left attached to columns that no longer belong to the table.
        /// </summary>
        public void ClearColumns()
        {
            foreach (IDataGenerationColumn column in _columns)
            {
                column.DataGeneratorOutput = null;
                column.DataGenerator = null;
            }
            _columns.Clear();
        }

        /// <summary>
        /// Loads without a solution, so no generators are shared and foreign keys are not read.
        /// </summary>
        public void FromXElement(XElement element)
        {
            FromXElement(element, null);
        }

        /// <summary>
        /// Rebuilds this table from a "Table" element: scalar attributes first, then generators,
        /// then columns, then foreign keys. Columns come after generators because a column's
        /// generator is added to DataGenerators through AddDataGenerator, which skips one already
        /// loaded. Foreign keys come last because they refer to columns that must already exist.
        /// </summary>
        public void FromXElement(XElement element, IDataGenerationSolution dataGenerationSolution)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            // Only an element named exactly "Table" is accepted; any other name throws
            // ArgumentException.
            if ((element.Name.LocalName == null) || (element.Name.LocalName != TableElementName))
            {
                throw new ArgumentException("element.Name");
            }
            // Stored before anything else is read, since generator lookup and foreign key loading
            // below both use it.
            _solution = dataGenerationSolution;
            // Each ParseChildAttribute call runs its setter only for the attribute it names, so a
            // missing attribute leaves the current value in place, for example the default of 1000
            // rows.
            element.ParseChildAttribute(CreationDateAttributeName, XAttributeParsers.DateTime(x => CreationDate = x));
            element.ParseChildAttribute(ModifiedDateAttributeName, XAttributeParsers.DateTime(x => ModifiedDate = x));
            SchemaName = element.GetChildAttributeValue(SchemaNameAttributeName);
            TableName = element.GetChildAttributeValue(TableNameAttributeName);
            element.ParseChildAttribute(IsTruncateDataAttributeName, XAttributeParsers.Boolean(x => IsTruncateData = x));
            element.ParseChildAttribute(IsUseExistingDataAttributeName, XAttributeParsers.Boolean(x => IsUseExistingData = x));
            element.ParseChildAttribute(NumberOfRowsToGenerateAttributeName, XAttributeParsers.Int64(x => NumberOfRowsToGenerate = x));
            element.ParseChildAttribute(ProviderIdAttributeName, XAttributeParsers.Guid(x => ProviderId = x));
            element.ParseChildAttribute(BatchSizeAttributeName, XAttributeParsers.Int32(x => BatchSize = x));
            // The result of parsing the Seed attribute becomes UsePredictableDataGeneration, and
            // ToXElement writes Seed only when that flag is set, so the flag and the seed
            // round-trip together.
            UsePredictableDataGeneration = element.ParseChildAttribute(SeedAttributeName, XAttributeParsers.Int32(x => Seed = x));
            // Old columns are cleared before reading so a reload replaces the columns instead of
            // appending to them.
            ClearColumns();
            if (element.HasElements)
            {
                var dataGeneratorsElement = element.Element(DataGeneratorsElementName);
                if ((dataGeneratorsElement != null) && dataGeneratorsElement.HasElements)
                {
                    // ToList takes a snapshot of the child elements before the loop body runs.
                    foreach (XElement dataGeneratorElement in dataGeneratorsElement.Elements().ToList())
                    {
                        if ((dataGeneratorElement != null) && dataGeneratorElement.HasAttributes)
                        {
                            var generatorTypeId = dataGeneratorElement.Attribute(GeneratorTypeIdAttributeName);
                            Guid id;
                            // Generator elements whose GeneratorTypeId attribute is missing, blank
                            // or not a GUID are skipped without error.
                            if ((generatorTypeId != null) && (!string.IsNullOrWhiteSpace(generatorTypeId.Value) && Guid.TryParse(generatorTypeId.Value, out id)))
                            {
                                var deserializedDataGenerator = DataGeneratorFactory.DeserializeDataGenerationDataSource(dataGeneratorElement);
                                if (deserializedDataGenerator != null)
                                {
                                    if ((_solution != null) && (_solution.DataSources != null))
                                    {
                                        // A generator with the same name (ignoring case) and the
                                        // same Id in the solution replaces the freshly read copy,
                                        // so this table and the solution refer to one shared
                                        // instance. ToXElement relies on that sharing when it
                                        // leaves solution generators out.
                                        IDataGenerator foundDataGenerator = _solution.DataSources.FirstOrDefault(x => string.Compare(x.Name, deserializedDataGenerator.Name, StringComparison.OrdinalIgnoreCase) == 0
                                                                                                                       && x.Id == deserializedDataGenerator.Id);
                                        DataGenerators.Add(foundDataGenerator ?? deserializedDataGenerator);
                                    }
                                    else
                                    {
                                        DataGenerators.Add(deserializedDataGenerator);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            var columnsElement = element.Element(ColumnsElementName);
            if ((columnsElement != null) && columnsElement.HasElements)
            {
                IEnumerable<XElement> columnElements = columnsElement.Elements();
                var columns = new List<IDataGenerationColumn>();
                foreach (XElement columnElement in columnElements)
                {
                    // Each column is created with this table as its parent and reads its own
                    // element with the solution passed in, so it can resolve its own references.
                    var column = new DataGenerationColumn(this);
                    column.FromXElement(columnElement, dataGenerationSolution);
                    if (column.DataGenerator != null)
                    {
                        AddDataGenerator(column.DataGenerator);
                    }
                    if ((column.DataGeneratorOutput != null) && (column.DataGeneratorOutput.Settings != null))
                    {
                        // The output's settings are pointed back at the column that owns them.
                        column.DataGeneratorOutput.Settings.DataGenerationColumn = column;
                    }
                    columns.Add(column);
                }
                // Columns go in as one batch through AddColumns, which sets the parent and
                // subscribes each column.
                AddColumns(columns);
            }
            if (ForeignKeys.Any())
            {
                // Foreign keys are always reset, even when loading without a solution, so keys
                // from an earlier load never survive.
                ForeignKeys.Clear();
            }
            // Without a solution the foreign keys cannot be resolved, so the table is left with
            // none.
            if (_solution == null)
            {
                return;
            }
            var foreignKeysElement = element.Element(ForeignKeysElementName);
            if (foreignKeysElement == null)
            {
                return;
            }
            foreach (XElement foreignKeyElement in foreignKeysElement.Elements())
            {
                var foreignKey = new DataGenerationForeignKey();
                foreignKey.FromXElement(foreignKeyElement, _solution);
                // Keys are added straight to the collection, so the name-based duplicate check and
                // the IsForeignKey marking in AddForeignKey do not run here.
                ForeignKeys.Add(foreignKey);
            }
        }

        /// <summary>
        /// Copies settings and generator choices from another table onto this one; SchemaName,
        /// TableName and the column list itself are kept. A null source throws.
        /// </summary>
        public void Merge(IDataGenerationTable dataSourceTable)
        {
            if (dataSourceTable == null)
            {
                throw new ArgumentNullException("dataSourceTable");
            }
            // Merging a table into itself returns at once; otherwise clearing DataGenerators below
            // would also empty the list being copied from.
            if (this == dataSourceTable)
            {
                return;
            }
            BatchSize = dataSourceTable.BatchSize;
            CreationDate = dataSourceTable.CreationDate;
            IsTruncateData = dataSourceTable.IsTruncateData;
            IsUseExistingData = dataSourceTable.IsUseExistingData;
            ModifiedDate = dataSourceTable.ModifiedDate;
            NumberOfRowsToGenerate = dataSourceTable.NumberOfRowsToGenerate;
            ProviderId = dataSourceTable.ProviderId;
            Seed = dataSourceTable.Seed;
            UsePredictableDataGeneration = dataSourceTable.UsePredictableDataGeneration;
            // Generators are replaced, not combined, so the result holds the source's generators
            // plus at most one random generator added below.
            DataGenerators.Clear();
            if (dataSourceTable.DataGenerators != null)
            {
                dataSourceTable.DataGenerators.Each(AddDataGenerator);
            }
            var foundColumns = new List<IDataGenerationColumn>();
            foreach (IDataGenerationColumn sourceColumn in dataSourceTable.Columns)
            {
                // A column matches when its name is equal ignoring case and its InternalDataType
                // is the same. For example, source columns Id (int) and Name (string) against
                // loaded columns Id (int), Name (string) and Email (string) match Id and Name;
                // Email is left over.
                IDataGenerationColumn loadedColumn = Columns.FirstOrDefault(x => string.Compare(x.Name, sourceColumn.Name, StringComparison.OrdinalIgnoreCase) == 0
                                                                                 && x.InternalDataType == sourceColumn.InternalDataType);
                if (loadedColumn != null)
                {
                    loadedColumn.DataGenerator = sourceColumn.DataGenerator;
                    loadedColumn.DataGeneratorOutput = sourceColumn.DataGeneratorOutput;
                    loadedColumn.IsIncludedInDataGeneration = sourceColumn.IsIncludedInDataGeneration;
                    foundColumns.Add(loadedColumn);
                }
            }
            // Loaded columns with no match in the source keep their own output but must still get
            // a generator from the merged list.
            var columnsNotFound = Columns.Except(foundColumns).ToList();
            if (!columnsNotFound.Any())
            {
                return;
            }
            // A generator already in the list that passes the Id test is reused; otherwise a new
            // RandomDataGenerator is created and added, so leftover columns never point at a
            // generator missing from DataGenerators.
            IDataGenerator randomDataGenerator = DataGenerators.FirstOrDefault(x => x.Id == Guid.Empty);
            if (randomDataGenerator == null)
            {
                randomDataGenerator = new RandomDataGenerator();
                DataGenerators.Add(randomDataGenerator);
            }
            foreach (IDataGenerationColumn column in columnsNotFound)
            {
                column.DataGenerator = randomDataGenerator;
                // The column's existing output is added to the random generator's outputs unless
                // already there, so the generator offers the output the column still uses.
                if ((column.DataGeneratorOutput != null) && (randomDataGenerator.Outputs != null) && !randomDataGenerator.Outputs.Contains(column.DataGeneratorOutput))
                {
                    randomDataGenerator.Outputs.Add(column.DataGeneratorOutput);
                }
            }
        }

        /// <summary>
        /// Saves without a solution, so every generator is written out.
        /// </summary>
        public XElement ToXElement()
        {
            return ToXElement(null);
        }

        /// <summary>
        /// Builds the "Table" element with the scalar settings as attributes and DataGenerators,
        /// Columns and ForeignKeys as child elements. FromXElement reads these children by name, so
        /// their order is not relied on when loading.
        /// </summary>
        public XElement ToXElement(IDataGenerationSolution dataGenerationSolution)
        {
            // Dates are written in UTC.
            var solutionElement = new XElement(TableElementName,
                                               SchemaName.ToXAttribute(SchemaNameAttributeName),
                                               TableName.ToXAttribute(TableNameAttributeName),
                                               CreationDate.ToUniversalTime().ToXAttribute(CreationDateAttributeName),
                                               ModifiedDate.ToUniversalTime().ToXAttribute(ModifiedDateAttributeName),
                                               IsTruncateData.ToXAttribute(IsTruncateDataAttributeName),
                                               IsUseExistingData.ToXAttribute(IsUseExistingDataAttributeName),
                                               NumberOfRowsToGenerate.ToXAttribute(NumberOfRowsToGenerateAttributeName),
                                               ProviderId.ToXAttribute(ProviderIdAttributeName),
                                               BatchSize.ToXAttribute(BatchSizeAttributeName));
            // Seed is written only when predictable generation is on; its absence on load sets
            // UsePredictableDataGeneration to whatever the Seed parse reports.
            if (UsePredictableDataGeneration)
            {
                solutionElement.Add(Seed.ToXAttribute(SeedAttributeName));
            }
            var outputsElements = new XElement(DataGeneratorsElementName);
            if (DataGenerators != null)
            {
                // With a solution, generators that also appear in its DataSources are left out;
                // FromXElement reuses the solution's instance when one with the same name and Id
                // exists there.
                if ((dataGenerationSolution != null) && dataGenerationSolution.DataSources != null)
                {
                    foreach (IDataGenerator dataSource in DataGenerators.Except(dataGenerationSolution.DataSources))
                    {
                        outputsElements.Add(dataSource.ToXElement());
                    }
                }
                else
                {
                    DataGenerators.Each(generator => outputsElements.Add(generator.ToXElement()));
                }
            }
            var columnElements = new XElement(ColumnsElementName);
            if (Columns != null)
            {
                Columns.Each(column => columnElements.Add(column.ToXElement()));
            }
            var foreignKeyElements = new XElement(ForeignKeysElementName);
            if (ForeignKeys != null)
            {
                ForeignKeys.Each(foreignKey => foreignKeyElements.Add(foreignKey.ToXElement()));
            }
            // The three container elements are always written, even when empty.
            solutionElement.Add(outputsElements);
            solutionElement.Add(columnElements);
            solutionElement.Add(foreignKeyElements);
            return solutionElement;
        }

        #endregion IDataGenerationTable Members

        #endregion Member Methods

        #region Event Handlers

        /// <summary>
        /// Flags the table when a column that can be excluded from generation is included and its
        /// output settings report an error.
        /// </summary>
        private void DetermineIfInvalidColumnSettingsError()
        {
            IsInvalidColumnSettingsError = Columns.Any(x => x.CanExcludeFromDataGeneration && x.IsIncludedInDataGeneration && (x.DataGeneratorOutput != null) && (x.DataGeneratorOutput.Settings != null) && x.DataGeneratorOutput.Settings.IsErrorPresent);
        }

        /// <summary>
        /// A column with an unsupported data type makes the table unsupported only when it is also
        /// not nullable and has no default value; a nullable column or one with a default is
        /// tolerated.
        /// </summary>
        private void DetermineIfTableSchemaIsNotSupported()
        {
            IsTableSchemaNotSupported = (Columns == null) || Columns.Any(x => !x.IsSupportedDataType && !x.IsNullable && x.DefaultValue == null);
        }

        #endregion Event Handlers

        #region INotifyPropertyChanged Members

        /// <summary>
        /// Raised for every property change below, and with an empty name when SchemaName or
        /// TableName changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        [NotifyPropertyChangedInvocator]
        private void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged.Raise(this, propertyName);
        }

        #endregion INotifyPropertyChanged Members

        #region Properties

        #region IDataGenerationTable Members

        /// <summary>
        /// Like the other setters, this raises PropertyChanged only when the value actually
        /// changes.
        /// </summary>
        public int BatchSize
        {
            get
            {
                return _batchSize;
            }
            set
            {
                if (value == _batchSize)
                {
                    return;
                }
                _batchSize = value;
                RaisePropertyChanged(BatchSizeAttributeName);
            }
        }

        /// <summary>
        /// Hidden from property grids; the collection is created once and never replaced.
        /// </summary>
        [Browsable(false)]
        public ObservableCollection<IDataGenerationColumn> Columns
        {
            get
            {
                return _columns;
            }
        }

        public DateTime CreationDate
        {
            get
            {
                return _creationDate;
            }
            set
            {
                if (_creationDate == value)
                {
                    return;
                }
                _creationDate = value;
                RaisePropertyChanged(CreationDateAttributeName);
            }
        }

        [Browsable(false)]
        public ObservableCollection<IDataGenerator> DataGenerators
        {
            get
            {
                return _dataGenerators;
            }
        }

        public ObservableCollection<IDataGenerationForeignKey> ForeignKeys
        {
            get
            {
                return _foreignKeys;
            }
        }

        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }
            set
            {
                if (_isBusy == value)
                {
                    return;
                }
                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }

        /// <summary>
        /// Read-only outside the class, since it is derived from the columns and set only by the
        /// column event handlers.
        /// </summary>
        public bool IsColumnOutputsError
        {
            get
            {
                return _isColumnOutputsError;
            }
            private set
            {
                if (_isColumnOutputsError == value)
                {
                    return;
                }
                _isColumnOutputsError = value;
                RaisePropertyChanged("IsColumnOutputsError");
            }
        }

        public bool IsProcessed
        {
            get
            {
                return _isProcessed;
            }
            set
            {
                if (value.Equals(_isProcessed))
                {
                    return;
                }
                _isProcessed = value;
                RaisePropertyChanged("IsProcessed");
            }
        }

        /// <summary>
        /// Publicly settable, but the next column change recomputes it.
        /// </summary>
        [XmlIgnore]
        public bool IsInvalidColumnSettingsError
        {
            get
            {
                return _isInvalidColumnSettingsError;
            }
            set
            {
                if (value.Equals(_isInvalidColumnSettingsError))
                {
                    return;
                }
                _isInvalidColumnSettingsError = value;
                RaisePropertyChanged("IsInvalidColumnSettingsError");
            }
        }

        public bool IsTableSchemaNotSupported
        {
            get
            {
                return _isTableSchemaNotSupported;
            }
            set
            {
                if (_isTableSchemaNotSupported == value)
                {
                    return;
                }
                _isTableSchemaNotSupported = value;
                RaisePropertyChanged("IsTableSchemaNotSupported");
            }
        }

        public bool IsTruncateData
        {
            get
            {
                return _isTruncateData;
            }
            set
            {
                if (_isTruncateData == value)
                {
                    return;
                }
                _isTruncateData = value;
                RaisePropertyChanged(IsTruncateDataAttributeName);
            }
        }

        public bool IsUseExistingData
        {
            get
            {
                return _isUseExistingData;
            }
            set
            {
                if (_isUseExistingData == value)
                {
                    return;
                }
                _isUseExistingData = value;
                RaisePropertyChanged(IsUseExistingDataAttributeName);
            }
        }

        public DateTime ModifiedDate
        {
            get
            {
                return _modifiedDate;
            }
            set
            {
                if (_modifiedDate == value)
                {
                    return;
                }
                _modifiedDate = value;
                RaisePropertyChanged(ModifiedDateAttributeName);
            }
        }

        public long NumberOfRowsToGenerate
        {
            get
            {
                return _numberOfRowsToGenerate;
            }
            set
            {
                if (value == _numberOfRowsToGenerate)
                {
                    return;
                }
                _numberOfRowsToGenerate = value;
                RaisePropertyChanged(NumberOfRowsToGenerateAttributeName);
            }
        }

        [Browsable(false)]
        public Guid ProviderId
        {
            get
            {
                return _providerId;
            }
            set
            {
                if (value.Equals(_providerId))
                {
                    return;
                }
                _providerId = value;
                RaisePropertyChanged(ProviderIdAttributeName);
            }
        }

        /// <summary>
        /// Combines schema and table names, for example "dbo" and "Orders" give "dbo.Orders". A
        /// blank schema returns TableName alone, and a null TableName gives null.
        /// </summary>
        public string QualifiedTableName
        {
            get
            {
                if (string.IsNullOrWhiteSpace(SchemaName))
                {
                    return TableName;
                }
                return TableName == null ? null : string.Format(CultureInfo.InvariantCulture, "{0}.{1}", SchemaName, TableName);
            }
        }

        public string SchemaName
        {
            get
            {
                return _schemaName;
            }
            set
            {
                if (_schemaName == value)
                {
                    return;
                }
                _schemaName = value;
                // An empty property name tells listeners that all properties changed, which also
                // covers the derived QualifiedTableName.
                RaisePropertyChanged(string.Empty);
            }
        }

        private const string SeedPropertyName = "Seed";
        private int _seed;

        public string TableName
        {
            get
            {
                return _tableName;
            }
            set
            {
                if (_tableName == value)
                {
                    return;
                }
                _tableName = value;
                // An empty name again, so QualifiedTableName listeners refresh as well.
                RaisePropertyChanged(string.Empty);
            }
        }

        private const string UsePredictableDataGenerationPropertyName = "UsePredictableDataGeneration";
        private bool _usePredictableDataGeneration;

        /// <summary>
        /// Written to and read from the Seed attribute only when UsePredictableDataGeneration is
        /// on.
        /// </summary>
        public int Seed
        {
            get
            {
                return _seed;
            }
            set
            {
                if (_seed == value)
                {
                    return;
                }
                _seed = value;
                RaisePropertyChanged(SeedPropertyName);
            }
        }

        public bool UsePredictableDataGeneration
        {
            get
            {
                return _usePredictableDataGeneration;
            }
            set
            {
                if (_usePredictableDataGeneration == value)
                {
                    return;
                }
                _usePredictableDataGeneration = value;
                RaisePropertyChanged(UsePredictableDataGenerationPropertyName);
            }
        }

        #endregion IDataGenerationTable Members

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Starts with empty collections and 1000 rows to generate. The CollectionChanged handler
        /// is attached here, before anything is added, so every column added later is subscribed
        /// and the flags are computed from the first add on.
        /// </summary>
        public DataGenerationTable()
        {
            _columns = new ObservableCollection<IDataGenerationColumn>();
            _dataGenerators = new ObservableCollection<IDataGenerator>();
            _foreignKeys = new ObservableCollection<IDataGenerationForeignKey>();
            _numberOfRowsToGenerate = 1000;

            _columns.CollectionChanged += ColumnsCollectionChanged;
        }

        #endregion Constructors
    }
}
