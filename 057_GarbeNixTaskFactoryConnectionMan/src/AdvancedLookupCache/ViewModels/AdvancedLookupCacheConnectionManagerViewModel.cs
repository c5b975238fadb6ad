/*
 * Edits the settings of an SSIS lookup-cache connection manager through a WPF view model. On
 * construction it reads each named property from the ConnectionManager's Properties collection
 * into private fields, and turns stored columns, input parameters and filter state into editable
 * collections. The view binds to the public properties and commands. Changes to Columns keep the
 * derived InputFilterColumns list in step and raise InputFilterColumnsChanged. Save validates
 * columns, parameters and filter criteria, writes every property back through converters, then
 * raises RequestClose; dialogs go through the injected dialog service, and the file picker is
 * requested as a message on the default messenger.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;
using System.Xml.Linq;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Model;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.QueryConverters;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Messages;
using ZENMEFEN.TaskFactory.Enums;
using GarbeNix.TaskFactory;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using Telerik.Windows.Controls.Data.DataFilter;
using Telerik.Windows.Data;
using LinqExpression = System.Linq.Expressions.Expression;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.ViewModels
{
    public class AdvancedLookupCacheConnectionManagerViewModel : ViewModelBase
    {
        /// <summary>
        /// Both events start with an empty delegate, so Close, Save and the column handlers can
        /// invoke them without checking for subscribers.
        /// </summary>
        public event EventHandler RequestClose = delegate { };
        public event EventHandler InputFilterColumnsChanged = delegate { };

        #region Private Fields
        /// <summary>
        /// The connection manager whose Properties collection LoadProperties reads and Save writes;
        /// it is fixed at construction.
        /// </summary>
        private readonly ConnectionManager _connectionManager;
        private readonly ITfDialogService _dialogService;
        /// <summary>
        /// Turns the value assigned to FilterCriteria into the SQL text that the property actually
        /// stores.
        /// </summary>
        private readonly IQueryConverter _queryConverter;

        private ObservableCollection<AdvancedLookupColumn> _columns;
        private bool _useCustomCachePath;
        private string _cacheDatabaseFileName;
        private LookupCacheMultipleMatchPolicy _multipleMatchPolicy;
        private bool _caseSensitiveComparison;
        private bool _useMemoryCache;
        private string _filterCriteria;
        private RelayCommand _closeCommand;
        private ObservableCollection<InputParameter> _inputParameters;
        /// <summary>
        /// Static, so the DataTypes list built on first read is shared by every instance of this
        /// view model.
        /// </summary>
        private static List<ListItem> _dataTypes;
        /// <summary>
        /// Filter descriptors for the filter editor; Save serializes them to XML under
        /// FilterObjectState, and LoadProperties rebuilds them from that XML.
        /// </summary>
        private CompositeFilterDescriptorCollection _filterObjectState;
        private List<ListItem> _matchPolicies;
        /// <summary>
        /// Column names exposed as the filter editor's property definitions, rebuilt from Columns
        /// whenever the columns change.
        /// </summary>
        private ObservableCollection<ItemPropertyDefinition> _inputFilterColumns;

        #endregion Private Fields

        #region ConnectionManagerProperty Constants
        /// <summary>
        /// Keys into the connection manager's Properties collection; each must match a property
        /// name there, or the indexer lookups in LoadProperties and Save fail.
        /// </summary>
        private const string UseCustomCachePathProperty = "UseCustomCachePath";
        private const string CacheDatabaseFileNameProperty = "CacheDatabaseFileName";
        private const string MultipleMatchPolicyProperty = "MultipleMatchPolicy";
        private const string CaseSensitiveComparisonProperty = "CaseSensitiveComparison";
        private const string UseMemoryCacheProperty = "UseMemoryCache";
        private const string FilterCriteriaProperty = "FilterCriteria";
        private const string ColumnsProperty = "Columns";
        private const string InputParametersProperty = "InputParameters";
        private const string FilterObjectStateProperty = "FilterObjectState";

        #endregion ConnectionManagerProperty Constants
        #region Constructor

        /// <summary>
        /// The three services are checked for null before use; args may be null and only supplies
        /// default columns when none are stored.
        /// </summary>
        public AdvancedLookupCacheConnectionManagerViewModel(ConnectionManager connectionManager,
            ITfDialogService dialogService,
            IQueryConverter queryConverter,
            ConnectionManagerUIArgs args)
        {
            if (connectionManager == null)
                throw new ArgumentNullException("connectionManager");

            if (dialogService == null)
                throw new ArgumentNullException("dialogService");

            if (queryConverter == null)
                throw new ArgumentNullException("queryConverter");

            _connectionManager = connectionManager;
            _dialogService = dialogService;
            _queryConverter = queryConverter;

            SaveCommand = new RelayCommand(Save);
            PreviewQueryCommand = new RelayCommand(PreviewQuery);
            OpenCacheFileNameCommand = new RelayCommand(OpenCacheFileDialog);

            RemoveOutputColumnCommand = new RelayCommand<RoutedEventArgs>(RemoveOutputColumn);

            // LoadProperties must run before the subscription below because it creates the Columns
            // collection; its catch block makes sure Columns is not null even when loading fails.
            LoadProperties(connectionManager, args);

            Columns.CollectionChanged += Columns_CollectionChanged;
        }

        /// <summary>
        /// Any newly added column with an empty name gets the defaults "NewColumn", DT_WSTR and
        /// length 50, and its PropertyChanged is hooked so later renames refresh the filter
        /// columns. InputFilterColumns is then rebuilt for every add, remove or reset.
        /// </summary>
        private void Columns_CollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null)
            {
                foreach (AdvancedLookupColumn c in e.NewItems.OfType<AdvancedLookupColumn>())
                {
                    if (string.IsNullOrEmpty(c.Name))
                    {
                        c.Name = "NewColumn";
                        c.DataType = DataTypeEnum.DT_WSTR;
                        c.Length = 50;
                        c.PropertyChanged += AdvancedLookupColumn_PropertyChanged;
                    }
                }
            }
            InputFilterColumns = GetInputFilterColumns(Columns);
        }

        /// <summary>
        /// Any property change on a hooked column rebuilds the whole InputFilterColumns list, which
        /// also raises InputFilterColumnsChanged through that property's setter.
        /// </summary>
        private void AdvancedLookupColumn_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            InputFilterColumns = GetInputFilterColumns(Columns);
        }

        #endregion Constructor

        #region Public Properties
        /// <summary>
        /// Reads into backing fields rather than properties, so no change notifications or
        /// converter calls happen while loading. An exception stops the remaining reads, shows one
        /// message, and leaves the later fields at their defaults.
        /// </summary>
        private void LoadProperties(ConnectionManager connection, ConnectionManagerUIArgs args)
        {
            try
            {
                _useCustomCachePath = Convert.ToBoolean(connection.Properties[UseCustomCachePathProperty].GetValue(connection));
                _cacheDatabaseFileName = Convert.ToString(connection.Properties[CacheDatabaseFileNameProperty].GetValue(connection));
                // A direct cast, so the stored value must already be a boxed
                // LookupCacheMultipleMatchPolicy; anything else throws InvalidCastException into
                // the catch block.
                _multipleMatchPolicy = (LookupCacheMultipleMatchPolicy)connection.Properties[MultipleMatchPolicyProperty].GetValue(connection);
                _caseSensitiveComparison = Convert.ToBoolean(connection.Properties[CaseSensitiveComparisonProperty].GetValue(connection));
                _useMemoryCache = Convert.ToBoolean(connection.Properties[UseMemoryCacheProperty].GetValue(connection));
                _filterCriteria = Convert.ToString(connection.Properties[FilterCriteriaProperty].GetValue(connection));
                
                // Saved XML filter state takes precedence over the SQL text. The SQL is parsed
                // only when no XML state exists, and with neither the filter state stays null.
                var filterObjectState = connection.Properties[FilterObjectStateProperty].GetValue(connection);
                if (filterObjectState != null && !string.IsNullOrEmpty(filterObjectState.ToString()))
                {
                    var xDocument = XDocument.Load(new StringReader(filterObjectState.ToString()));
                    _filterObjectState = xDocument.GetFilterDescriptorCollection();
                }
                else if (!string.IsNullOrEmpty(_filterCriteria))
                {
                    var filters = new CompositeFilterDescriptorCollection();
                    // The criteria is wrapped in a full SELECT with a WHERE clause so the SQL
                    // converter can parse it; "Id = @Key" becomes "select * from blah where Id =
                    // @Key" before conversion.
                    filters.AddRange(SqlToTelerikCompositeFilter.ConvertSqlToFilter(String.Format(CultureInfo.InvariantCulture, "select * from blah where {0}", _filterCriteria)));
                    _filterObjectState = filters;
                }
                _columns = GetColumns(connection.Properties[ColumnsProperty].GetValue(connection));
                // When nothing is stored and args are given, the columns are built from the args'
                // virtual columns instead.
                if (args != null && Columns.Count == 0)
                    _columns = Converters.ConvertVirtualColumnsToAdvancedLookupColumns(args);

                _inputParameters = GetInputParameters(connection.Properties[InputParametersProperty].GetValue(connection));

                _inputFilterColumns = GetInputFilterColumns(_columns);

            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture,
                    "An error occurred loading properties. Error was '{0}'", ex.Message),
                    "Error loading properties");
                // Columns must be non-null because the constructor subscribes to its
                // CollectionChanged right after this method returns.
                if (_columns == null)
                    _columns = new ObservableCollection<AdvancedLookupColumn>();
            }
        }

        /// <summary>
        /// Each converted column has its PropertyChanged hooked before wrapping, so renaming it
        /// refreshes InputFilterColumns.
        /// </summary>
        private ObservableCollection<AdvancedLookupColumn> GetColumns(object columns)
        {
            var cols = Converters.ConvertColumnsPropertyToAdvancedLookupColumns(columns);
            cols.ForEach(x => x.PropertyChanged += AdvancedLookupColumn_PropertyChanged);
            return new ObservableCollection<AdvancedLookupColumn>(cols);
        }

        /// <summary>
        /// Columns with a null or empty name are skipped. Every other name is bracketed and typed
        /// as string, so the column "CustomerId" becomes the filter property "[CustomerId]".
        /// </summary>
        private ObservableCollection<ItemPropertyDefinition> GetInputFilterColumns(IEnumerable<AdvancedLookupColumn> columns)
        {
            var ret = new ObservableCollection<ItemPropertyDefinition>();
            foreach (var column in columns.Where(x => !string.IsNullOrEmpty(x.Name)))
            {
                var col = new ItemPropertyDefinition(string.Format("[{0}]", column.Name), typeof(string));
                ret.Add(col);
            }
            return ret;
        }

        /// <summary>
        /// A stored List&lt;InputParameter&gt; is wrapped as is, and any other enumerable is read
        /// item by item through reflection. A null value makes the foreach throw, which
        /// LoadProperties' catch handles. An empty result gets one blank parameter, so the editor
        /// shows at least one row.
        /// </summary>
        private ObservableCollection<InputParameter> GetInputParameters(object parametersProperty)
        {
            var list = parametersProperty as List<InputParameter>;
            if (list != null)
                return new ObservableCollection<InputParameter>(list);

            var enumerable = (IEnumerable)parametersProperty;

            list = new List<InputParameter>();
            foreach (var obj in enumerable)
            {
                var param = new InputParameter();
                // GetProperty returns null when the item has no ParameterName property, and the
                // GetValue call then throws.
                param.ParameterName = Convert.ToString(
                    obj.GetType().GetProperty("ParameterName").GetValue(obj, null));
                list.Add(param);
            }
            if (list.Count == 0)
            {
                list.Add(new InputParameter { ParameterName = string.Empty });
            }

            return new ObservableCollection<InputParameter>(list);
        }

        /// <summary>
        /// The setter raises both PropertyChanged and InputFilterColumnsChanged on every
        /// assignment, even when the same list is assigned again.
        /// </summary>
        public ObservableCollection<ItemPropertyDefinition> InputFilterColumns
        {
            get
            {
                return _inputFilterColumns;
            }
            set
            {
                _inputFilterColumns = value;
                RaisePropertyChanged(() => InputFilterColumns);
                OnInputFilterColumnsChanged();
            }
        }
        /// <summary>
        /// Rebuilds InputFilterColumns from the new collection before notifying listeners that
        /// Columns changed.
        /// </summary>
        public ObservableCollection<AdvancedLookupColumn> Columns
        {
            get
            {
                return _columns;
            }
            set
            {
                _columns = value;
                InputFilterColumns = GetInputFilterColumns(_columns);
                RaisePropertyChanged(() => Columns);
            }
        }

        /// <summary>
        /// This property is used to display all input parameters as available columns. 
        /// This is specifically used for the Filter editor since we want it to treat parameters like columns
        /// </summary>
        public ObservableCollection<InputParameter> InputParametersForFilter
        {
            // Builds a new collection on every read, so edits made to the returned list do not
            // reach InputParameters.
            get { return BuildInputFilterForFilters(_inputParameters); }
        }

        private ObservableCollection<InputParameter> BuildInputFilterForFilters(ObservableCollection<InputParameter> inputParameters)
        {
            // Each name is wrapped as a quoted @-reference, so the parameter "CustId" appears as
            // "'@CustId'" among the filter editor's columns.
            return new ObservableCollection<InputParameter>(inputParameters.Select((InputParameter param) => new InputParameter() { ParameterName = String.Format("'@{0}'", param.ParameterName) }).ToList());
        }

        public ObservableCollection<InputParameter> InputParameters
        {
            get
            {
                return _inputParameters;
            }
            set
            {
                _inputParameters = value;
                RaisePropertyChanged(() => InputParameters);
            }
        }

        public bool UseCustomCachePath
        {
            get { return _useCustomCachePath; }
            set
            {
                _useCustomCachePath = value;
                RaisePropertyChanged(() => UseCustomCachePath);
            }
        }

        public string CacheDatabaseFileName
        {
            get { return _cacheDatabaseFileName; }
            set
            {
                _cacheDatabaseFileName = value;
                RaisePropertyChanged(() => CacheDatabaseFileName);
            }
        }
        /// <summary>
        /// Built on first read and cached per instance. Each entry's Text is the enum member's
        /// Description attribute when present, otherwise its name, and Value is the boxed enum
        /// member.
        /// </summary>
        public List<ListItem> MultipleMatchPolicies
        {
            get
            {
                if (_matchPolicies != null)
                    return _matchPolicies;

                var dataTypeEnum = typeof(LookupCacheMultipleMatchPolicy);

                var list = new List<ListItem>();
                foreach (object obj in Enum.GetValues(dataTypeEnum))
                {
                    var attribute =
                        obj.GetType()
                            .GetField(obj.ToString())
                            .GetCustomAttributes(typeof(DescriptionAttribute), false);

                    var text = string.Empty;

                    if (attribute.Length > 0)
                        text = ((DescriptionAttribute)attribute[0]).Description;
                    else
                        text = Enum.GetName(dataTypeEnum, obj);

                    list.Add(new ListItem() { Value = obj, Text = text });
                }
                _matchPolicies = list;
                return _matchPolicies;

            }
        }

        /// <summary>
        /// Built the same way as MultipleMatchPolicies, but stored in the static field, so the
        /// first read by any instance fills it for all of them.
        /// </summary>
        public List<ListItem> DataTypes
        {
            get
            {
                if (_dataTypes != null)
                    return _dataTypes;

                var dataTypeEnum = typeof(DataTypeEnum);

                var list = new List<ListItem>();
                foreach (object obj in Enum.GetValues(dataTypeEnum))
                {
                    var attribute =
                        obj.GetType()
                            .GetField(obj.ToString())
                            .GetCustomAttributes(typeof(DescriptionAttribute), false);

                    var text = string.Empty;

                    if (attribute.Length > 0)
                        text = ((DescriptionAttribute)attribute[0]).Description;
                    else
                        text = Enum.GetName(dataTypeEnum, obj);

                    list.Add(new ListItem() { Value = obj, Text = text });
                }
                _dataTypes = list;
                return _dataTypes;

            }
        }
        public LookupCacheMultipleMatchPolicy MultipleMatchPolicy
        {
            get { return _multipleMatchPolicy; }
            set
            {
                _multipleMatchPolicy = value;
                RaisePropertyChanged(() => MultipleMatchPolicy);
            }
        }

        public bool CaseSensitiveComparison
        {
            get { return _caseSensitiveComparison; }
            set
            {
                _caseSensitiveComparison = value;
                RaisePropertyChanged(() => CaseSensitiveComparison);
            }
        }

        public bool UseMemoryCache
        {
            get { return _useMemoryCache; }
            set
            {
                _useMemoryCache = value;
                RaisePropertyChanged(() => UseMemoryCache);
            }
        }

        /// <summary>
        /// The setter stores the converter's SQL output, not the value passed in, and raises no
        /// change notification; the getter returns that SQL.
        /// </summary>
        public string FilterCriteria
        {
            get { return _filterCriteria; }
            set
            {
                _filterCriteria = _queryConverter.ConvertToSqlQuery(value);
            }
        }

        /// <summary>
        /// A plain field wrapper with no change notification; Save serializes whichever collection
        /// is held here at that moment.
        /// </summary>
        public CompositeFilterDescriptorCollection FilterObjectState
        {
            get
            {
                return _filterObjectState;
            }
            set
            {
                _filterObjectState = value;
            }
        }
        /// <summary>
        /// Created lazily on first read; with CanClose as written here, the command can always
        /// execute.
        /// </summary>
        public ICommand CloseCommand
        {
            get
            {
                return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        #endregion Public Properties
        #region Commands Commands

        /// <summary>
        /// Used to preview the filter query
        /// </summary>
        public ICommand PreviewQueryCommand { get; private set; }
        /// <summary>
        /// Shows the SQL held in FilterCriteria, which is the query converter's output rather than
        /// the raw editor value.
        /// </summary>
        private void PreviewQuery()
        {
            _dialogService.ShowMessage(FilterCriteria, "Filter Query Preview");
        }

        private void OnInputFilterColumnsChanged()
        {
            InputFilterColumnsChanged(this, null);
        }

        public virtual void Close()
        {
            RequestClose(this, null);
        }

        /// <summary>
        /// Virtual, so overriding it changes whether CloseCommand can execute.
        /// </summary>
        public virtual bool CanClose()
        {
            return true;
        }

        public RelayCommand<RoutedEventArgs> RemoveOutputColumnCommand { get; private set; }
        /// <summary>
        /// The column to remove is taken from the DataContext of the element that raised the event.
        /// If the source is not a FrameworkElement bound to an AdvancedLookupColumn, nothing
        /// happens and no dialog is shown.
        /// </summary>
        private void RemoveOutputColumn(RoutedEventArgs e)
        {
            var fe = e.Source as FrameworkElement;
            if (fe == null)
                return;
            var item = fe.DataContext as AdvancedLookupColumn;
            if (item == null)
                return;

            if (_dialogService.ShowMessage("Are you sure you want to delete this column?", "Delete Column?",
                                           MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                // Removing the column raises Columns_CollectionChanged, which already rebuilds the
                // filter columns; the following lines rebuild them again and raise the
                // notifications explicitly.
                Columns.Remove(item);
                InputFilterColumns = GetInputFilterColumns(Columns);
                RaisePropertyChanged(() => Columns);
                RaisePropertyChanged(() => InputFilterColumns);
            }
        }

        /// <summary>
        /// Used to delete an output column.
        /// </summary>
        /// <param name="column"></param>
        public void RemoveOuputColumn(AdvancedLookupColumn column)
        {
            // Asks for the same confirmation and removes the column the same way as the command
            // handler, but for a column passed in directly.
            if (_dialogService.ShowMessage("Are you sure you want to delete this column?", "Delete Column?",
                               MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                Columns.Remove(column);
                InputFilterColumns = GetInputFilterColumns(Columns);
                RaisePropertyChanged(() => Columns);
            }
        }

        /// <summary>
        /// Used to delete an input parameter.
        /// </summary>
        /// <param name="param"></param>
        public void RemoveInputParameter(InputParameter param)
        {
            // Only the parameter list changes; FilterCriteria keeps any condition that mentions
            // the removed parameter.
            if (_dialogService.ShowMessage("Are you sure you want to delete this parameter?", "Delete Parameter?",
                               MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                InputParameters.Remove(param);
                RaisePropertyChanged(() => InputParameters);
            }
        }

        public ICommand SaveCommand { get; private set; }

        #endregion Commands Commands
        #region Open File Dialog
        public ICommand OpenCacheFileNameCommand { get; private set; }
        private void OpenCacheFileDialog()
        {
            // Only sends the request with the current file name and an *.s3db filter; this method
            // does not change CacheDatabaseFileName itself.
            Messenger.Default.Send<OpenFileDialogMessage>(new OpenFileDialogMessage(CacheDatabaseFileName,
                                                                                    "SQLite Databases Packages (*.s3db)|*.s3db"));
        }
        #endregion Open File Dialog
        #region Save Commands

        /// <summary>
        /// Returns an empty string when the settings are valid, otherwise the messages to show.
        /// Missing columns or empty criteria return at once; otherwise column and parameter
        /// messages accumulate. Any exception becomes a single error message, so Save still stops.
        /// </summary>
        private string ValidateSettings()
        {
            var validationErrors = string.Empty;
            try
            {
                if (Columns.Count == 0)
                    return "At least one cache column needs to be defined";
                if (string.IsNullOrEmpty(FilterCriteria))
                    return "No Input Parameter Conditions have been defined";

                validationErrors = ValidateColumns();

                //validate input params
                var parametersWithValues = InputParameters.Where((InputParameter x) => !string.IsNullOrEmpty(x.ParameterName));
                if (parametersWithValues.Any())
                {
                    foreach (InputParameter param in parametersWithValues)
                    {
                        // The character check comes first, so a parameter with invalid characters
                        // reports only that error and not a missing condition.
                        if (!CheckParametersForInvalidCharacters(param.ParameterName))
                        {
                            validationErrors += String.Format("Parameter '{0}' contains invalid characters. Valid characters are any alphanumeric character, underscores and dashes. \n", param.ParameterName);
                        }
                        else if (!CheckIfParameterHasCondition(FilterCriteria, param.ParameterName))
                        {
                            validationErrors += String.Format("Parameter '{0}' does not have a condition. Parameters must append the @ symbol in front of the parameter name. Add '@{0}' to an Input Filter Condition. \n\n", param.ParameterName);
                        }
                    }
                    validationErrors += CheckIfAnyColumnsDoNotExistInFilterCriteria(FilterCriteria, Columns);
                }
                else
                {
                    validationErrors += "There are no input parameters defined.\n";
                }

                if (!string.IsNullOrEmpty(validationErrors))
                    return validationErrors;

                return string.Empty;
            }
            catch (Exception ex)
            {
                return "Could not validate form. Error was " + ex.Message;
            }
        }

        /// <summary>
        /// A column can collect several messages. For example, DT_WSTR with CodePage 1252 and
        /// Length 5000 yields both a code page and a length error, while DT_STR fails at length
        /// 8001 and passes at 8000.
        /// </summary>
        private string ValidateColumns()
        {
            string errors = String.Empty;
            foreach (AdvancedLookupColumn column in Columns)
            {
                if (column.Length < 0)
                    errors += String.Format("{0} has an invalid length. Must be greater than 0. \n", column.Name);

                switch (column.DataType)
                {
                    case DataTypeEnum.DT_STR:
                        if (column.CodePage == 0)
                            errors += String.Format("{0} has an invalid code page. Default is 1252. \n", column.Name);
                        if (column.Length == 0 || column.Length > 8000)
                            errors += String.Format("{0} has an invalid length. Must be between 1 and 8000. \n", column.Name);
                        break;
                    case DataTypeEnum.DT_WSTR:
                        if (column.CodePage != 0)
                            errors += String.Format("{0} has an invalid code page. Must be 0. \n", column.Name);
                        if (column.Length == 0 || column.Length > 4000)
                            errors += String.Format("{0} has an invalid length. Must be between 1 and 4000. \n", column.Name);
                        break;
                    case DataTypeEnum.DT_NUMERIC:
                        if (column.Precision == 0)
                            errors += String.Format("{0} has an invalid precision. Must be between greater than 0. Default is 18. \n", column.Name);
                        break;
                    case DataTypeEnum.DT_BYTES:
                        if (column.Length == 0)
                            errors += String.Format("{0} has an invalid length. Must be between 1 and 8000. \n", column.Name);
                        break;
                    case DataTypeEnum.DT_TEXT:
                        if (column.CodePage == 0)
                            errors += String.Format("{0} has an invalid code page. Default is 1252. \n", column.Name);
                        if (column.Length != 0)
                            errors += String.Format("{0} has an invalid length. Must be 0. \n", column.Name);
                        break;
                    case DataTypeEnum.DT_NTEXT:
                        if (column.CodePage != 0)
                            errors += String.Format("{0} has an invalid code page. Must be 0. \n", column.Name);
                        if (column.Length != 0)
                            errors += String.Format("{0} has an invalid length. Must be 0. \n", column.Name);
                        break;
                    // Types not listed are normalised rather than checked: their length,
                    // precision, scale and code page are set to zero on the column itself. Save
                    // validates before writing, so those zeros are what gets saved.
                    default:
                        column.Length = 0;
                        column.Precision = 0;
                        column.Scale = 0;
                        column.CodePage = 0;
                        break;
                }
            }
            return errors;
        }

        private string CheckIfAnyColumnsDoNotExistInFilterCriteria(string filterCriteria, ObservableCollection<AdvancedLookupColumn> columns)
        {
            return String.Empty;
        }

        private bool CheckIfParameterHasCondition(string filterCriteria, string parameter)
        {
            return filterCriteria.Contains(String.Format("@{0}", parameter));
        }

        private bool CheckParametersForInvalidCharacters(string parameterName)
        {
            // char.IsLetterOrDigit accepts Unicode letters and digits; "Cust Id" fails because of
            // the space, and "Cust_Id-2" passes. Empty names never reach this check because
            // ValidateSettings filters them out first.
            return parameterName.All(x => char.IsLetterOrDigit(x) || x == '_' || x == '-');
        }

        /// <summary>
        /// Nothing is written when validation returns text. The properties are then written one at
        /// a time; if one SetValue throws, the ones already written keep their new values, the
        /// error is shown, and the dialog stays open.
        /// </summary>
        private void Save()
        {
            try
            {
                //do validation
                string validationResult = ValidateSettings();
                if (!string.IsNullOrEmpty(validationResult))
                {
                    _dialogService.ShowMessage(validationResult, "Validation failed.");
                    return;
                }

                _connectionManager.Properties[UseCustomCachePathProperty].SetValue(
                    _connectionManager, UseCustomCachePath);

                // Columns and parameters go through converters into the legacy shapes that
                // LoadProperties reads back.
                _connectionManager.Properties[ColumnsProperty].SetValue(_connectionManager,
                                                                       Converters.ConvertAdvancedLookupColumnsToLegacyAdvancedLookupColumns(Columns));
                //need a convert to list<dynamic> to be compatible with the original values
                _connectionManager.Properties[InputParametersProperty].SetValue(_connectionManager,
                                                                        Converters.ConvertInputParametersToLegacyInputParameters(InputParameters));

                _connectionManager.Properties[CacheDatabaseFileNameProperty].SetValue(
                    _connectionManager, CacheDatabaseFileName);
                _connectionManager.Properties[MultipleMatchPolicyProperty].SetValue(
                    _connectionManager, MultipleMatchPolicy);
                // The filter editor's state is stored as an XML string, the same form
                // LoadProperties parses back with XDocument.Load.
                var filterStateAsString = FilterObjectState.GetXDocument<AdvancedLookupColumn>().ToString();
                _connectionManager.Properties[FilterObjectStateProperty].SetValue(
                    _connectionManager, filterStateAsString);
                _connectionManager.Properties[CaseSensitiveComparisonProperty].SetValue(
                    _connectionManager, CaseSensitiveComparison);
                _connectionManager.Properties[UseMemoryCacheProperty].SetValue(
                    _connectionManager, UseMemoryCache);
                _connectionManager.Properties[FilterCriteriaProperty].SetValue(
                    _connectionManager, FilterCriteria);

                // RequestClose is raised only after every property write has succeeded.
                RequestClose(this, null);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
            }

        }


        #endregion Save Commands
    }
}
