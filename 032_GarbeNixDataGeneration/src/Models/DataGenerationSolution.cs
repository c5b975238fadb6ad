/*
 * Holds a data generation solution: its identity, target connection string, pre- and post-execute
 * SQL, data sources, tables and current table selection, with a change notification for each
 * settable property. Adding a generator to DataSources, directly or during load, sets that
 * generator's Solution to this instance through the collection-changed handler. FromXElement
 * rebuilds the state in a fixed order: identity and parameterization provider first, then scalar
 * attributes, data sources, tables, a second table pass for foreign keys, and finally the selected
 * table. ToXElement writes the same structure back, with the connection string passed through
 * StringEncrypt.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Linq.Expressions;
using System.Xml.Linq;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Parameterization;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Factories;
using GarbeNix.DataGeneration.Helpers;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Models
{
    /// <summary>
    /// Data Generation Solution object class.
    /// </summary>
    [SuppressMessage("ReSharper", "CSharpWarnings::CS1591", Justification = "Performance over documentation")]
    public sealed class DataGenerationSolution : IDataGenerationSolution
    {
        /// <summary>
        /// Element and attribute names are shared by FromXElement and ToXElement. Name,
        /// SelectedTable, PreExecuteSql and PostExecuteSql are also passed to PropertyChanged, so
        /// renaming one changes both the XML format and the notification name.
        /// </summary>
        private const string DataGenerationSolutionElementName = "DataGenerationSolution";
        private const string UniqueIdAttributeName = "UniqueId";

        private const string DataSourcesElementName = "DataSources";
        private const string NameAttributeName = "Name";
        private const string SelectedTableElementName = "SelectedTable";
        private const string SelectedTableSchemaNameAttributeName = "SchemaName";
        private const string SelectedTableTableNameAttributeName = "TableName";
        private const string TablesElementName = "Tables";
        private const string TargetConnectionStringAttributeName = "TargetConnectionString";
        private const string PostExecuteSqlPropertyName = "PostExecuteSql";
        private const string PreExecuteSqlPropertyName  = "PreExecuteSql";

        /// <summary>
        /// _connectionString holds the raw value as set. The getter routes it through
        /// ParameterizationProvider, while ToXElement writes this field itself.
        /// </summary>
        private string _connectionString;
        private string _filepath;
        private string _name;
        private IDataGenerator _selectedDataSource;
        private IDataGenerationTable _selectedTable;
        /// <summary>
        /// Starts null and stays null until Tables is assigned, which a successful FromXElement
        /// always does.
        /// </summary>
        private IEnumerable<IDataGenerationTable> _tables;
        private string _preExecuteSql;
        private string _postExecuteSql;

        /// <summary>
        /// Initializes new instance of DataGenerationSolution.
        /// </summary>
        public DataGenerationSolution()
        {
            // Each new instance gets a random UniqueId, and the parameterization provider is keyed
            // with it. The SQL fields start as empty strings rather than null.
            UniqueId             = Guid.NewGuid();
            _preExecuteSql       = string.Empty;
            _postExecuteSql      = string.Empty;
            ParameterizationProvider = new DataGenerationParameterizationProvider(UniqueId);
            DataSources          = new ObservableCollection<IDataGenerator>();
            // The handler is attached before any generator can be added, so every generator added
            // later gets its Solution set.
            DataSources.CollectionChanged += OnDataSourcesCollectionChanged;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public Guid UniqueId { get; private set; }

        public IParameterizationProvider ParameterizationProvider { get; private set; }

        public string ConnectionString
        {
            get
            {
                // Returns the provider's result for this property, given the stored field, so the
                // value read is not necessarily the raw value stored.
                return ParameterizationProvider.GetTypedParameter(() => ConnectionString, _connectionString);
            }

            set
            {
                // The comparison is against the stored field, not the getter's provider result, so
                // setting the same raw value again raises no event.
                if (value == _connectionString)
                {
                    return;
                }

                _connectionString = value;
                RaisePropertyChanged("ConnectionString");
            }
        }
        public ObservableCollection<IDataGenerator> DataSources { get; private set; }

        public string Filepath
        {
            get
            {
                return _filepath;
            }

            set
            {
                if (value == _filepath)
                {
                    return;
                }

                _filepath = value;
                RaisePropertyChanged("Filepath");
            }
        }

        /// <summary>
        /// Gets or sets name of object
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }

            set
            {
                if (value == _name)
                {
                    return;
                }

                _name = value;
                RaisePropertyChanged(NameAttributeName);
            }
        }

        public IDataGenerator SelectedDataSource
        {
            get
            {
                return _selectedDataSource;
            }

            set
            {
                // Static Equals handles null on either side, so setting null while the selection
                // is already null raises nothing.
                if (Equals(value, _selectedDataSource))
                {
                    return;
                }

                _selectedDataSource = value;
                // The notification name matches the property name. Bindings that listen for
                // "SelectedDataSource" refresh.
                RaisePropertyChanged("SelectedDataSource");
            }
        }

        /// <summary>
        /// Gets or sets table selected by user
        /// </summary>
        public IDataGenerationTable SelectedTable
        {
            get
            {
                return _selectedTable;
            }

            set
            {
                if (Equals(value, _selectedTable))
                {
                    return;
                }

                _selectedTable = value;
                RaisePropertyChanged(SelectedTableElementName);
            }
        }

        /// <summary>
        /// Gets or sets list of tables from Data Generation Solution
        /// </summary>
        public IEnumerable<IDataGenerationTable> Tables
        {
            get
            {
                return _tables;
            }

            set
            {
                if (Equals(value, _tables))
                {
                    return;
                }

                _tables = value;
                // Notifies with "Tables".
                RaisePropertyChanged("Tables");
            }
        }

        public string PreExecuteSql
        {
            get
            {
                return _preExecuteSql;
            }
            set
            {
                if (_preExecuteSql == value)
                {
                    return;
                }

                _preExecuteSql = value;
                RaisePropertyChanged(PreExecuteSqlPropertyName);
            }
        }

        public string PostExecuteSql
        {
            get
            {
                return _postExecuteSql;
            }
            set
            {
                if (_postExecuteSql == value)
                {
                    return;
                }

                _postExecuteSql = value;
                RaisePropertyChanged(PostExecuteSqlPropertyName);
            }
        }

        /// <summary>
        /// Converts XElement to Data Generation Solution object.
        /// </summary>
        [SuppressMessage("ReSharper", "RedundantToStringCall", Justification = "Needed for converting null to String Value")]
        public static IDataGenerationSolution ConvertFromXElement(XElement element)
        {
            // The constructor's random UniqueId and provider are replaced inside FromXElement by a
            // provider keyed with the parsed identity.
            var result = new DataGenerationSolution();
            result.FromXElement(element);
            return result;
        }

        /// <summary>
        /// Sets parameters from XElement.
        /// </summary>
        /// <exception cref="ArgumentNullException">element</exception>
        [SuppressMessage("ReSharper", "RedundantToStringCall", Justification = "Needed for converting null to String Value")]
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Only the local name is checked, so the element's XML namespace is ignored.
            if (element.Name.LocalName == null || element.Name.LocalName != DataGenerationSolutionElementName)
            {
                throw new ArgumentException(Strings.IncorrectElementName, "element");
            }

            // The provider is recreated after UniqueId is parsed, so it is keyed to the loaded
            // identity rather than the random one from the constructor.
            element.ParseChildAttribute(UniqueIdAttributeName, XAttributeParsers.Guid(x => UniqueId = x));
            ParameterizationProvider = new DataGenerationParameterizationProvider(UniqueId);

            // Name changes only when the attribute is present; the attributes below are read
            // either way.
            if (element.Attribute(NameAttributeName) != null)
            {
                Name = element.GetChildAttributeValue(NameAttributeName);
            }

            // A null result from a missing attribute becomes an empty string, matching the
            // constructor's defaults.
            PreExecuteSql  = element.GetChildAttributeValue(PreExecuteSqlPropertyName)  ?? string.Empty;
            PostExecuteSql = element.GetChildAttributeValue(PostExecuteSqlPropertyName) ?? string.Empty;

            var encrptedConnectionString = element.GetChildAttributeValue(TargetConnectionStringAttributeName);

            // A non-blank value is first treated as encrypted. If Decrypt throws FormatException,
            // the text is used as the connection string as it stands. A blank value leaves
            // ConnectionString unchanged.
            if (!string.IsNullOrWhiteSpace(encrptedConnectionString))
            {
                try
                {
                    ConnectionString = StringEncrypt.Decrypt(encrptedConnectionString);
                }
                catch (FormatException)
                {
                    ConnectionString = encrptedConnectionString;
                }
            }

            // Each child element of DataSources goes through the factory, and any result that
            // comes back null is dropped.
            var dataSources = new List<IDataGenerator>();
            var elementXDataSourcesElement = element.Element(DataSourcesElementName);
            if (elementXDataSourcesElement != null)
            {
                var dataSourceElements = elementXDataSourcesElement.Elements();
                dataSources.AddRange(dataSourceElements.Select(DataGeneratorFactory.DeserializeDataGenerationDataSource).Where(dataSource => dataSource != null));
        }

            // The old generators are cleared only after the new list is built. The new ones are
            // then added one at a time, so each raises an Add event and gets its Solution set to
            // this instance.
            DataSources.Clear();
            
            dataSources.Each(DataSources.Add);

            // First pass: builds one table per element and hands it this solution, while Tables
            // still holds its earlier value (null on a fresh instance).
            var lst = new List<IDataGenerationTable>();

            var elementTablesXElement = element.Element(TablesElementName);
            if (elementTablesXElement != null)
            {
                foreach (var item in elementTablesXElement.Elements())
            {
                var table = new DataGenerationTable();
                    table.FromXElement(item, this);
                lst.Add(table);
            }
        }

            // Both branches yield an ObservableCollection, so no tables gives an empty collection,
            // not null.
            var tables = lst.Any() ? new ObservableCollection<IDataGenerationTable>(lst) : new ObservableCollection<IDataGenerationTable>();

            // Tables must be set before the second pass, so anything that looks up tables through
            // this solution sees every loaded table.
            Tables = tables;

            // Second pass: each element is parsed again into a temporary table, now with the full
            // Tables in place. Its foreign keys are added to the table of the same schema and name
            // from the first pass, matched ordinally and ignoring case.
            if (elementTablesXElement != null)
            {
                foreach (var item in elementTablesXElement.Elements())
                {
                    var table = new DataGenerationTable();
                    table.FromXElement(item, this);

                    var tableInDataGenerationSolution = tables.First(x => string.Compare(x.SchemaName, table.SchemaName, StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(x.TableName, table.TableName, StringComparison.OrdinalIgnoreCase) == 0);
                    if (tableInDataGenerationSolution != null)
                    {
                        table.ForeignKeys.Each(tableInDataGenerationSolution.AddForeignKey);
                    }
                }
            }

            var elementSelectedTableElement = element.Element(SelectedTableElementName);

            // With no SelectedTable element, or one without attributes, SelectedTable keeps its
            // previous value.
            if (elementSelectedTableElement == null || !elementSelectedTableElement.HasAttributes)
            {
                return;
            }

            var selectedTableSchemaName = elementSelectedTableElement.GetChildAttributeValue(SelectedTableSchemaNameAttributeName);
            var selectedTableTableName = elementSelectedTableElement.GetChildAttributeValue(SelectedTableTableNameAttributeName);

            // The selection is matched against the freshly loaded tables, and no match sets
            // SelectedTable to null.
            SelectedTable = tables.FirstOrDefault(x => string.Compare(x.SchemaName, selectedTableSchemaName, StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(x.TableName, selectedTableTableName, StringComparison.OrdinalIgnoreCase) == 0);
        }

        /// <summary>
        /// Converts properties of object to XElement.
        /// </summary>
        [SuppressMessage("ReSharper", "RedundantToStringCall", Justification = "Needed for converting null to String Value")]
        public XElement ToXElement()
        {
            // A blank Name or blank SQL is written as an empty attribute rather than left out. The
            // connection string is encrypted from the raw field, not from the parameterized
            // getter.
            var element = new XElement
            (
                DataGenerationSolutionElementName,
                UniqueId.ToXAttribute(UniqueIdAttributeName),
                string.IsNullOrWhiteSpace(Name) ? string.Empty.ToXAttribute(NameAttributeName) : Name.ToXAttribute(NameAttributeName),
                string.IsNullOrWhiteSpace(_connectionString) ? string.Empty.ToXAttribute(TargetConnectionStringAttributeName) : StringEncrypt.Encrypt(_connectionString).ToXAttribute(TargetConnectionStringAttributeName),
                string.IsNullOrWhiteSpace(PreExecuteSql)  ? string.Empty.ToXAttribute(PreExecuteSqlPropertyName)  : PreExecuteSql.ToXAttribute(PreExecuteSqlPropertyName),
                string.IsNullOrWhiteSpace(PostExecuteSql) ? string.Empty.ToXAttribute(PostExecuteSqlPropertyName) : PostExecuteSql.ToXAttribute(PostExecuteSqlPropertyName)
            );

            // The DataSources element is always written, left empty when there are no generators;
            // null entries are skipped.
            var dataSourcesElements = new XElement(DataSourcesElementName);

            if (DataSources != null)
            {
                foreach (var dataSource in DataSources)
                {
                    if (dataSource != null)
                    {
                        dataSourcesElements.Add(dataSource.ToXElement());
                    }
                }
            }

            element.Add(dataSourcesElements);

            var tableElements = new XElement(TablesElementName);

            if (Tables != null)
            {
                // Distinct uses the tables' own equality, so a table listed twice is written once.
                // Each table gets this solution when it serializes.
                Tables.Distinct().Each(table => tableElements.Add(table.ToXElement(this)));
            }

            element.Add(tableElements);

            // The SelectedTable element is always written. With no selection it has no attributes,
            // which FromXElement reads as keeping the current selection.
            var selectedTableElement = new XElement(SelectedTableElementName);

            if (SelectedTable != null)
            {
                selectedTableElement.Add(SelectedTable.SchemaName != null ? SelectedTable.SchemaName.ToXAttribute(SelectedTableSchemaNameAttributeName) : string.Empty.ToXAttribute(SelectedTableSchemaNameAttributeName));
                selectedTableElement.Add(SelectedTable.TableName != null ? SelectedTable.TableName.ToXAttribute(SelectedTableTableNameAttributeName) : string.Empty.ToXAttribute(SelectedTableTableNameAttributeName));
            }

            element.Add(selectedTableElement);

            return element;
        }

        /// <summary>
        /// Every setter notifies through here, using the Raise helper on the event.
        /// </summary>
        [NotifyPropertyChangedInvocator]
        private void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged.Raise(this, propertyName);
        }

        /// <summary>
        /// Keeps each generator's Solution in step with membership of DataSources. Add and Replace
        /// set it to this instance on the new items, Remove and Replace clear it on the old items,
        /// and Move changes nothing. Reset clears only the items listed in OldItems.
        /// </summary>
        private void OnDataSourcesCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e == null)
            {
                return;
            }

            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Move:
                    break;

                case NotifyCollectionChangedAction.Add:
                    if (e.NewItems != null)
                    {
                        e.NewItems.OfType<IDataGenerator>().Each(AssignSolution);
                    }

                    break;

                case NotifyCollectionChangedAction.Remove:
                    if (e.OldItems != null)
                    {
                        e.OldItems.OfType<IDataGenerator>().Each(ClearSolution);
                    }
                    break;

                case NotifyCollectionChangedAction.Replace:
                    if (e.OldItems != null)
                    {
                        e.OldItems.OfType<IDataGenerator>().Each(ClearSolution);
                    }

                    if (e.NewItems != null)
                    {
                        e.NewItems.OfType<IDataGenerator>().Each(AssignSolution);
                    }

                    break;

                case NotifyCollectionChangedAction.Reset:
                    if (e.OldItems != null)
                    {
                        e.OldItems.OfType<IDataGenerator>().Each(ClearSolution);
                    }
                    break;
            }
        }

        /// <summary>
        /// An instance method because it stores this; ClearSolution needs no instance and is
        /// static.
        /// </summary>
        private void AssignSolution(IDataGenerator generator)
        {
            if (generator == null)
            {
                return;
            }

            generator.Solution = this;
        }

        private static void ClearSolution(IDataGenerator generator)
        {
            if (generator == null)
            {
                return;
            }

            generator.Solution = null;
        }

    }
}
