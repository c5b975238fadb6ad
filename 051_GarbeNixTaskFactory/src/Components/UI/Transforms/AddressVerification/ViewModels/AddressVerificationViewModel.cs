namespace GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Input;
    using GalaSoft.MvvmLight.Command;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using Models;
    using GarbeNix.TaskFactory.Components.Transforms.AddressVerification;
    
    /// <summary>
    /// The view model for the address verification editor
    /// </summary>
    public class AddressVerificationViewModel : TfViewModelBase
    {
        /// <summary>
        /// The is database settings visible
        /// </summary>
        private bool _isDatabaseSettingsVisible;

        /// <summary>
        /// The is output columns visible
        /// </summary>
        private bool _isOutputColumnsVisible;

        /// <summary>
        /// The is source data visible
        /// </summary>
        private bool _isSourceDataVisible;

        /// <summary>
        /// The error row disposition
        /// </summary>
        private DTSRowDisposition _errorRowDisposition;

        /// <summary>
        /// The address2 source column
        /// </summary>
        private InputColumn _address2SourceColumn;

        /// <summary>
        /// Set once the address2 source column is resolved or set
        /// </summary>
        private bool _address2SourceColumnResolved;

        /// <summary>
        /// The address source column
        /// </summary>
        private InputColumn _addressSourceColumn;

        /// <summary>
        /// The city source column
        /// </summary>
        private InputColumn _citySourceColumn;

        /// <summary>
        /// The firm name source column
        /// </summary>
        private InputColumn _firmNameSourceColumn;

        /// <summary>
        /// Set once the firm name source column is resolved or set
        /// </summary>
        private bool _firmNameSourceColumnResolved;

        /// <summary>
        /// The state source column
        /// </summary>
        private InputColumn _stateSourceColumn;

        /// <summary>
        /// The zip code source column
        /// </summary>
        private InputColumn _zipCodeSourceColumn;

        /// <summary>
        /// The column behaviors cache
        /// </summary>
        private List<ListItem> _columnBehaviors;

        /// <summary>
        /// The data types cache
        /// </summary>
        private List<ListItem> _dataTypes;

        /// <summary>
        /// The error row dispositions cache
        /// </summary>
        private List<ListItem> _errorRowDispositions;

        /// <summary>
        /// The unverified address behaviors cache
        /// </summary>
        private List<ListItem> _unverifiedAddressBehaviors;

        /// <summary>
        /// The address data columns
        /// </summary>
        private ObservableCollection<InputColumn> _addressDataColumns;

        /// <summary>
        /// The ui steps cache
        /// </summary>
        private ObservableCollection<ListItem> _uiSteps;

        /// <summary>
        /// The verification output columns
        /// </summary>
        private ObservableCollection<VerificationOutputColumn> _verificationOutputColumns;

        /// <summary>
        /// The design time component
        /// </summary>
        private readonly CManagedComponentWrapper _designTimeComponent;

        /// <summary>
        /// The meta data
        /// </summary>
        private readonly IDTSComponentMetaData100 _metaData;

        /// <summary>
        /// The dialog service
        /// </summary>
        private readonly ITfDialogService _dialogService;

        /// <summary>
        /// The input columns
        /// </summary>
        private readonly ObservableCollection<InputColumn> _inputColumns;

        /// <summary>
        /// The address2 source column lineage unique identifier
        /// </summary>
        private readonly int _address2SourceColumnLineageId = -1;

        /// <summary>
        /// The address source column lineage unique identifier
        /// </summary>
        private readonly int _addressSourceColumnLineageId = -1;

        /// <summary>
        /// The city source column lineage unique identifier
        /// </summary>
        private readonly int _citySourceColumnLineageId = -1;

        /// <summary>
        /// The firm name source column lineage unique identifier
        /// </summary>
        private readonly int _firmNameSourceColumnLineageId = -1;

        /// <summary>
        /// The state source column lineage unique identifier
        /// </summary>
        private readonly int _stateSourceColumnLineageId = -1;

        /// <summary>
        /// The zip code source column lineage unique identifier
        /// </summary>
        private readonly int _zipCodeSourceColumnLineageId = -1;

        /// <summary>
        /// The unverified address behavior
        /// </summary>
        private UnverifiedAddressBehavior _unverifiedAddressBehavior;

        /// <summary>
        /// The close command
        /// </summary>
        private RelayCommand _closeCommand;

        /// <summary>
        /// Initializes a new instance of the <see cref="AddressVerificationViewModel" /> class.
        /// </summary>
        public AddressVerificationViewModel()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AddressVerificationViewModel" /> class.
        /// </summary>
        /// <param name="metaData">The meta data.</param>
        /// <param name="dialogService">The dialog service.</param>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public AddressVerificationViewModel(IDTSComponentMetaData100 metaData, ITfDialogService dialogService)
        {
            // The dialog service is stored before the try block so that Save can still report
            // errors even if reading the metadata fails part way through.
            _dialogService = dialogService;
            try
            {
                _metaData = metaData;
                // Instantiate returns the design-time wrapper that Save later uses to call
                // SetUsageType on the chosen source columns.
                _designTimeComponent = _metaData.Instantiate();

                // The virtual input columns must be built before the lineage lookups below,
                // because every source column property resolves its selection from this list on
                // first read.
                _inputColumns = BuildVirtualInputColumns();
                _errorRowDisposition = _metaData.InputCollection[0].ErrorRowDisposition;

                // Source columns are stored as "#" followed by a lineage ID, for example "#42",
                // which Save writes. The "#" is stripped before parsing. If the text does not
                // parse, for example the empty string Save writes for an unused optional column,
                // TryParse sets the ID to 0.
                int.TryParse(
                    _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Firm Name Source Column", "-1")
                        .Replace("#", string.Empty),
                    out _firmNameSourceColumnLineageId);

                int.TryParse(
                    _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Address1 Source Column", "-1")
                        .Replace("#", string.Empty),
                    out _addressSourceColumnLineageId);

                int.TryParse(
                     _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Address2 Source Column", "-1")
                        .Replace("#", string.Empty),
                    out _address2SourceColumnLineageId);

                int.TryParse(
                    _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("City Source Column", "-1")
                        .Replace("#", string.Empty),
                    out _citySourceColumnLineageId);

                int.TryParse(
                    _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("State Source Column", "-1")
                        .Replace("#", string.Empty),
                    out _stateSourceColumnLineageId);

                int.TryParse(
                    _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Zip Source Column", "-1")
                        .Replace("#", string.Empty),
                    out _zipCodeSourceColumnLineageId);

                // The stored property value is cast directly to the enum, and 1 is passed as the
                // fallback. A stored value outside the enum range still casts without error.
                _unverifiedAddressBehavior =
                    (UnverifiedAddressBehavior)
                    _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Unverifiable Address Behavior",
                        1);

                // The output column list is built once here. Later edits change only this
                // in-memory list until Save writes it back.
                _verificationOutputColumns =
                    new ObservableCollection<VerificationOutputColumn>(CreateVerificationOutputColumns());

                // The editor opens on the source data step. This must match the first entry of
                // UiSteps.
                IsSourceDataVisible = true;

                // Save is created here, and Close is created lazily. If the constructor fails
                // before this line, SaveCommand stays null.
                SaveCommand = new RelayCommand(Save);
            }
            catch (Exception ex)
            {
                // Errors are shown rather than rethrown, so the dialog can still open with some
                // fields left null or at their defaults.
                dialogService.ShowErrorMessage(ex.Message, "Error");
            }
        }
        
        /// <summary>
        /// Gets or sets the verification output columns.
        /// </summary>
        /// <value>
        /// The verification output columns.
        /// </value>
        public ObservableCollection<VerificationOutputColumn> VerificationOutputColumns
        {
            get
            {
                return _verificationOutputColumns;
            }

            set
            {
                _verificationOutputColumns = value;
                RaisePropertyChanged(() => VerificationOutputColumns);
            }
        }

        /// <summary>
        /// Adds the missing verification columns.
        /// </summary>
        /// <param name="list">The verification output column list.</param>
        private void AddMissingVerificationColumns(ref List<VerificationOutputColumn> list)
        {
            var columns = new List<Tuple<string, int, DataType>>
                              {
                                  new Tuple<string, int, DataType>("AddressLine1", 255, DataType.DT_WSTR),  
                                  new Tuple<string, int, DataType>("AddressLine2", 255, DataType.DT_WSTR), 
                                  new Tuple<string, int, DataType>("City", 255, DataType.DT_WSTR), 
                                  new Tuple<string, int, DataType>("State", 3, DataType.DT_WSTR),         
                                  new Tuple<string, int, DataType>("ZipCode", 10, DataType.DT_WSTR),              
                                  new Tuple<string, int, DataType>("ResponseCode", 0, DataType.DT_I1),            
                                  new Tuple<string, int, DataType>("AbbreviatedCity", 255, DataType.DT_WSTR),     
                                  new Tuple<string, int, DataType>("AddressComponentChanged", 0, DataType.DT_BOOL),
                                  new Tuple<string, int, DataType>("AddressKey", 255, DataType.DT_WSTR),          
                                  new Tuple<string, int, DataType>("AddressNotFound", 0, DataType.DT_BOOL),           
                                  new Tuple<string, int, DataType>("AddressStandardized", 0, DataType.DT_BOOL),       
                                  new Tuple<string, int, DataType>("AllOrPartFirmLineUsedForAddressLine", 0, DataType.DT_BOOL),
                                  new Tuple<string, int, DataType>("BetterAddressExists", 0, DataType.DT_BOOL),       
                                  new Tuple<string, int, DataType>("CarrierRoute", 255, DataType.DT_WSTR),        
                                  new Tuple<string, int, DataType>("CarrierRouteRateSortIndicator", 255, DataType.DT_WSTR),
                                  new Tuple<string, int, DataType>("City", 255, DataType.DT_WSTR),                    
                                  new Tuple<string, int, DataType>("CityStateCorrected", 0, DataType.DT_BOOL),        
                                  new Tuple<string, int, DataType>("CountyCode", 255, DataType.DT_WSTR),             
                                  new Tuple<string, int, DataType>("DeliveryPoint", 255, DataType.DT_WSTR),           
                                  new Tuple<string, int, DataType>("FirmName", 255, DataType.DT_WSTR),               
                                  new Tuple<string, int, DataType>("FirstPostDirection", 255, DataType.DT_WSTR),      
                                  new Tuple<string, int, DataType>("FirstPreDirection", 255, DataType.DT_WSTR),       
                                  new Tuple<string, int, DataType>("FirstSuffix", 255, DataType.DT_WSTR),             
                                  new Tuple<string, int, DataType>("IncorrectSecondaryNumber", 0, DataType.DT_BOOL),  
                                  new Tuple<string, int, DataType>("InsufficientIncorrectData", 0, DataType.DT_BOOL), 
                                  new Tuple<string, int, DataType>("InvalidCityStateZip", 0, DataType.DT_BOOL),       
                                  new Tuple<string, int, DataType>("LookupStatus", 255, DataType.DT_WSTR),            
                                  new Tuple<string, int, DataType>("MainPostOfficeOutputCity", 255, DataType.DT_WSTR),
                                  new Tuple<string, int, DataType>("MainPostOfficeOutputState", 255, DataType.DT_WSTR),
                                  new Tuple<string, int, DataType>("MatchedPrimaryNumber", 255, DataType.DT_WSTR),    
                                  new Tuple<string, int, DataType>("MatchedSecondaryNumber", 255, DataType.DT_WSTR),  
                                  new Tuple<string, int, DataType>("MilitaryMatch", 0, DataType.DT_BOOL),             
                                  new Tuple<string, int, DataType>("MissingSecondaryNumber", 0, DataType.DT_BOOL),    
                                  new Tuple<string, int, DataType>("MultipleResponseCanBeBrokenUsingTheLowestZip4", 0, DataType.DT_BOOL),
                                  new Tuple<string, int, DataType>("MultipleResponseDueToMagnetStreetSyndrome", 0, DataType.DT_BOOL),
                                  new Tuple<string, int, DataType>("NoMatchDueToEws", 0, DataType.DT_BOOL),           
                                  new Tuple<string, int, DataType>("NonPoBoxDualAddress", 0, DataType.DT_BOOL),       
                                  new Tuple<string, int, DataType>("NoZip4Assigned", 0, DataType.DT_BOOL),            
                                  new Tuple<string, int, DataType>("PoBoxDualAddress", 0, DataType.DT_BOOL),          
                                  new Tuple<string, int, DataType>("PrimaryName", 255, DataType.DT_WSTR),            
                                  new Tuple<string, int, DataType>("PrimaryNumber", 255, DataType.DT_WSTR),           
                                  new Tuple<string, int, DataType>("ResponseCode", 255, DataType.DT_WSTR),            
                                  new Tuple<string, int, DataType>("RuralRouteNumber", 255, DataType.DT_WSTR),        
                                  new Tuple<string, int, DataType>("SecondaryNumber", 255, DataType.DT_WSTR),         
                                  new Tuple<string, int, DataType>("SecondaryNumberUnit", 255, DataType.DT_WSTR),     
                                  new Tuple<string, int, DataType>("SecondPostDirection", 255, DataType.DT_WSTR),     
                                  new Tuple<string, int, DataType>("SecondPreDirection", 255, DataType.DT_WSTR),      
                                  new Tuple<string, int, DataType>("SecondSuffix", 255, DataType.DT_WSTR),            
                                  new Tuple<string, int, DataType>("SmallTownDefault", 0, DataType.DT_BOOL),         
                                  new Tuple<string, int, DataType>("StandardizedOutputCityStateZip", 255, DataType.DT_WSTR),   
                                  new Tuple<string, int, DataType>("StandardizedPrUrbanizationName", 255, DataType.DT_WSTR),   
                                  new Tuple<string, int, DataType>("StreetNameChanged", 0, DataType.DT_BOOL),                  
                                  new Tuple<string, int, DataType>("UniqueZipCodeDefault", 0, DataType.DT_BOOL),               
                                  new Tuple<string, int, DataType>("UniqueZipCodeMatch", 0, DataType.DT_BOOL),                 
                                  new Tuple<string, int, DataType>("UnofficialPostOfficeName", 0, DataType.DT_BOOL),           
                                  new Tuple<string, int, DataType>("UnverifiableCityState", 0, DataType.DT_BOOL),              
                                  new Tuple<string, int, DataType>("ZipCode4", 255, DataType.DT_WSTR),                         
                                  new Tuple<string, int, DataType>("ZipCodeAssignedWithMultipleResponse", 255, DataType.DT_WSTR),                                    
                                  new Tuple<string, int, DataType>("ZipCodeCorrected", 0, DataType.DT_BOOL),                 
                                  new Tuple<string, int, DataType>("ZipMoveMatch", 0, DataType.DT_BOOL),    
                              };

            // A default column is added only when no entry with the same address column name
            // exists yet. Columns already mapped or remapped from metadata keep their settings,
            // and the defaults fill in the rest.
            foreach (var outColumn in columns.Where(outColumn => list.FirstOrDefault(x => x.AddressColumnName == outColumn.Item1) == null))
            {
                // Each added default starts as NoAction, with its output name equal to its address
                // column name, and with Id 0, meaning it has no metadata column yet. A length of 0
                // is used for the non-string types.
                list.Add(new VerificationOutputColumn(
                             outColumn.Item1,
                             ColumnBehavior.NoAction,
                             outColumn.Item1,
                             outColumn.Item3,
                             outColumn.Item2,
                             0,
                             0,
                             0,
                             0));
            }
        }

        /// <summary>
        /// Builds the virtual input columns.
        /// </summary>
        /// <returns>Virtual Input columns</returns>
        private ObservableCollection<InputColumn> BuildVirtualInputColumns()
        {
            // The virtual input lists every upstream column, not only those already selected as
            // inputs. Any upstream column can therefore be offered as a source.
            IDTSVirtualInput100 virtualInput = _metaData.InputCollection[0].GetVirtualInput();

            var outputColumns = new ObservableCollection<InputColumn>();

            foreach (var column in
                virtualInput.VirtualInputColumnCollection.Cast<IDTSVirtualInputColumn100>().Select(
                    column => new InputColumn { Name = column.Name, LineageID = column.LineageID, DataType = column.DataType }))
            {
                outputColumns.Add(column);
            }
            return outputColumns;
        }

        /// <summary>
        /// Checks for duplicate names.
        /// </summary>
        /// <returns>Return error message</returns>
        private string CheckForDuplicateNames()
        {
            // Entries are grouped by the VerificationOutputColumn object itself, so whatever
            // equality that type defines decides what counts as a duplicate.
            List<VerificationOutputColumn> list = VerificationOutputColumns
                .GroupBy(x => x)
                .Where(g => g.Count() > 1)
                .Select(y => y.Key)
                .ToList();

            if (!list.Any())
            {
                // An empty string is returned so that Validate can append the result
                // unconditionally.
                return string.Empty;
            }

            return string.Format(
                CultureInfo.InvariantCulture,
                "The following column(s) have the same column name '{0}'", string.Join(",", list));
        }

        /// <summary>
        /// This leverages metadata to find the input and output columns
        /// that are mapped to address data.
        /// </summary>
        /// <returns>The list of VerificationOuputColumns to define the output of the SSIS column.</returns>
        private List<VerificationOutputColumn> CreateVerificationOutputColumns()
        {
            var verificationOutputColumns = new List<VerificationOutputColumn>();

            // loop through the input column collection and map the address input columns to helper address columns
            foreach (IDTSInputColumn100 inputColumn in _metaData.InputCollection[0].InputColumnCollection)
            {
                // Only input columns tagged with an "AddressDataColumn" property become MapTo
                // entries. That tag is how a mapping survives between editor sessions.
                IDTSCustomProperty100 customProperty = inputColumn.CustomPropertyCollection.GetCustomPropertyInCollection("AddressDataColumn");

                if (customProperty.DoesPropertyHaveValue())
                {
                    var verificationOutputColumn = new VerificationOutputColumn(
                        customProperty.Value.ToString(),
                        ColumnBehavior.MapTo,
                        inputColumn.Name,
                        inputColumn.DataType,
                        inputColumn.Length,
                        inputColumn.Precision,
                        inputColumn.Scale,
                        inputColumn.CodePage,
                        inputColumn.ID);

                    // The lineage ID is kept only for MapTo entries, because these refer to an
                    // existing upstream column.
                    verificationOutputColumn.LineageId = inputColumn.LineageID;

                    verificationOutputColumns.Add(verificationOutputColumn);
                }
            }

            // loop throiugh the output collection, if an output column has a custom "AddressDataColumn" attribute then set it up as ReMapTo
            foreach (IDTSOutputColumn100 column in _metaData.OutputCollection[0].OutputColumnCollection)
            {
                // Output columns tagged with "AddressDataColumn" are the ones Save created for
                // ReMapTo. Their metadata ID is kept so Save can update them in place.
                IDTSCustomProperty100 customProperty = column.CustomPropertyCollection.GetCustomPropertyInCollection("AddressDataColumn");

                if (customProperty.DoesPropertyHaveValue())
                {
                    var verificationOutputColumn = new VerificationOutputColumn(
                        customProperty.Value.ToString(),
                        ColumnBehavior.ReMapTo,
                        column.Name,
                        column.DataType,
                        column.Length,
                        column.Precision,
                        column.Scale,
                        column.CodePage,
                        column.ID);

                    verificationOutputColumns.Add(verificationOutputColumn);
                }
            }

            // The defaults are added after both metadata passes, so any persisted mapping takes
            // precedence over the NoAction default for the same address column.
            AddMissingVerificationColumns(ref verificationOutputColumns);

            return verificationOutputColumns;
        }

        /// <summary>
        /// Gets or sets the Address2 source column.
        /// </summary>
        /// <value>
        /// The address2 source column.
        /// </value>
        public InputColumn Address2SourceColumn
        {
            get
            {
                if (_address2SourceColumn == null && !_address2SourceColumnResolved)
                {
                    // The selection is resolved lazily from the stored lineage ID, and only among
                    // string columns. A stored ID that matches no such column yields null, which
                    // Validate reports. The optional Address2 and firm name columns are resolved
                    // once, so a null the user sets stays null; the other source column properties
                    // below look up again whenever their field is null.
                    _address2SourceColumn = InputColumnsForAddressData.FirstOrDefault(x => x.LineageID == _address2SourceColumnLineageId);
                    _address2SourceColumnResolved = true;
                }

                return _address2SourceColumn;
            }

            set
            {
                _address2SourceColumnResolved = true;
                _address2SourceColumn = value;
                RaisePropertyChanged(() => Address2SourceColumn);
            }
        }

        /// <summary>
        /// Gets or sets the address of the source column.
        /// </summary>
        /// <value>
        /// The address of the source column.
        /// </value>
        public InputColumn AddressSourceColumn
        {
            get
            {
                if (_addressSourceColumn == null)
                {
                    _addressSourceColumn = InputColumnsForAddressData.FirstOrDefault(x => x.LineageID == _addressSourceColumnLineageId);
                }

                return _addressSourceColumn;
            }

            set
            {
                _addressSourceColumn = value;
                RaisePropertyChanged(() => AddressSourceColumn);
            }
        }

        /// <summary>
        /// Gets or sets the city source column.
        /// </summary>
        /// <value>
        /// The city source column.
        /// </value>
        public InputColumn CitySourceColumn
        {
            get
            {
                if (_citySourceColumn == null)
                {
                    _citySourceColumn = InputColumnsForAddressData.FirstOrDefault(x => x.LineageID == _citySourceColumnLineageId);
                }

                return _citySourceColumn;
            }

            set
            {
                _citySourceColumn = value;
                RaisePropertyChanged(() => CitySourceColumn);
            }
        }

        /// <summary>
        /// Gets the column behaviors.
        /// </summary>
        /// <value>
        /// The column behaviors.
        /// </value>
        public List<ListItem> ColumnBehaviors
        {
            get
            {
                // This list is built once from the enum and cached for the life of the view model.
                return _columnBehaviors ?? (_columnBehaviors = GetListOfItemsFromEnum(typeof(ColumnBehavior)));
            }
        }

        /// <summary>
        /// Gets the data types.
        /// </summary>
        /// <value>
        /// The data types.
        /// </value>
        public List<ListItem> DataTypes
        {
            get
            {
                if (_dataTypes != null)
                {
                    return _dataTypes;
                }

                // Some data types are left out of the choices. The list is computed only on the
                // first read.
                var dataTypesToExclude = GetDataTypesToExclude();
                _dataTypes = GetListOfItemsFromEnum(typeof(DataType), dataTypesToExclude);

                return _dataTypes;
            }
        }

        /// <summary>
        /// Gets or sets the error row disposition.
        /// </summary>
        /// <value>
        /// The error row disposition.
        /// </value>
        public DTSRowDisposition ErrorRowDisposition
        {
            get
            {
                return _errorRowDisposition;
            }

            set
            {
                _errorRowDisposition = value;
                RaisePropertyChanged(() => ErrorRowDisposition);
            }
        }

        /// <summary>
        /// Gets the error row dispositions.
        /// </summary>
        /// <value>
        /// The error row dispositions.
        /// </value>
        public List<ListItem> ErrorRowDispositions
        {
            get
            {
                return _errorRowDispositions ?? (_errorRowDispositions = GetListOfItemsFromEnum(typeof(DTSRowDisposition)));
            }
        }

        /// <summary>
        /// Gets or sets the firm name source column.
        /// </summary>
        /// <value>
        /// The firm name source column.
        /// </value>
        public InputColumn FirmNameSourceColumn
        {
            get
            {
                if (_firmNameSourceColumn == null && !_firmNameSourceColumnResolved)
                {
                    _firmNameSourceColumn = InputColumnsForAddressData.FirstOrDefault(x => x.LineageID == _firmNameSourceColumnLineageId);
                    _firmNameSourceColumnResolved = true;
                }

                return _firmNameSourceColumn;
            }

            set
            {
                _firmNameSourceColumnResolved = true;
                _firmNameSourceColumn = value;
                RaisePropertyChanged(() => FirmNameSourceColumn);
            }
        }

        /// <summary>
        /// Gets the input columns for address data.
        /// </summary>
        /// <value>
        /// The input columns for address data.
        /// </value>
        public ObservableCollection<InputColumn> InputColumnsForAddressData
        {
            get
            {
                if (_addressDataColumns != null)
                {
                    return _addressDataColumns;
                }

                _addressDataColumns = new ObservableCollection<InputColumn>();
                // Only DT_WSTR and DT_STR columns are offered for address parts. Columns of other
                // types can never be selected as sources.
                foreach (var inputColumn in _inputColumns.Where(x => x.DataType == DataType.DT_WSTR || x.DataType == DataType.DT_STR))
                {
                    _addressDataColumns.Add(inputColumn);
                }

                return _addressDataColumns;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is database settings visible.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is database settings visible; otherwise, <c>false</c>.
        /// </value>
        public bool IsDatabaseSettingsVisible
        {
            get
            {
                return _isDatabaseSettingsVisible;
            }

            set
            {
                // The early return avoids raising a change notification when the value has not
                // changed. The other visibility setters do the same.
                if (_isDatabaseSettingsVisible == value)
                {
                    return;
                }

                _isDatabaseSettingsVisible = value;
                RaisePropertyChanged("IsDatabaseSettingsVisible");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is output columns visible.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is output columns visible; otherwise, <c>false</c>.
        /// </value>
        public bool IsOutputColumnsVisible
        {
            get
            {
                return _isOutputColumnsVisible;
            }

            set
            {
                if (_isOutputColumnsVisible == value)
                {
                    return;
                }

                _isOutputColumnsVisible = value;
                RaisePropertyChanged("IsOutputColumnsVisible");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is source data visible.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is source data visible; otherwise, <c>false</c>.
        /// </value>
        public bool IsSourceDataVisible
        {
            get
            {
                return _isSourceDataVisible;
            }

            set
            {
                if (_isSourceDataVisible == value)
                {
                    return;
                }

                _isSourceDataVisible = value;
                RaisePropertyChanged("IsSourceDataVisible");
            }
        }

        /// <summary>
        /// Gets or sets the state source column.
        /// </summary>
        /// <value>
        /// The state source column.
        /// </value>
        public InputColumn StateSourceColumn
        {
            get
            {
                if (_stateSourceColumn == null)
                {
                    _stateSourceColumn = InputColumnsForAddressData.FirstOrDefault(x => x.LineageID == _stateSourceColumnLineageId);
                }

                return _stateSourceColumn;
            }

            set
            {
                _stateSourceColumn = value;
                RaisePropertyChanged(() => StateSourceColumn);
            }
        }

        /// <summary>
        /// Gets the UI steps.
        /// </summary>
        /// <value>
        /// The UI steps.
        /// </value>
        public ObservableCollection<ListItem> UiSteps
        {
            get
            {
                if (_uiSteps != null)
                {
                    return _uiSteps;
                }
                
                // The order of this list is the order of the steps in the UI. Each value must be a
                // UiStep, because StepChanged casts it back.
                _uiSteps = new ObservableCollection<ListItem>
                               {
                                   new ListItem("Source Data", UiStep.SourceData),
                                   new ListItem("Output Columns", UiStep.OutputColumns)
                               };
                return _uiSteps;
            }
        }

        /// <summary>
        /// Gets or sets the unverified address behavior.
        /// </summary>
        /// <value>
        /// The unverified address behavior.
        /// </value>
        public UnverifiedAddressBehavior UnverifiedAddressBehavior
        {
            get
            {
                return _unverifiedAddressBehavior;
            }

            set
            {
                if (_unverifiedAddressBehavior == value)
                {
                    return;
                }

                _unverifiedAddressBehavior = value;
                RaisePropertyChanged("UnverifiedAddressBehavior");
            }
        }
        
        /// <summary>
        /// Gets the unverified address behaviors.
        /// </summary>
        /// <value>
        /// The unverified address behaviors.
        /// </value>
        public List<ListItem> UnverifiedAddressBehaviors
        {
            get
            {
                return _unverifiedAddressBehaviors ?? (_unverifiedAddressBehaviors = GetListOfItemsFromEnum(typeof(UnverifiedAddressBehavior)));
            }
        }

        /// <summary>
        /// Gets or sets the zip code source column.
        /// </summary>
        /// <value>
        /// The zip code source column.
        /// </value>
        public InputColumn ZipCodeSourceColumn
        {
            get
            {
                if (_zipCodeSourceColumn == null)
                {
                    _zipCodeSourceColumn = InputColumnsForAddressData.FirstOrDefault(x => x.LineageID == _zipCodeSourceColumnLineageId);
                }

                return _zipCodeSourceColumn;
            }

            set
            {
                _zipCodeSourceColumn = value;
                RaisePropertyChanged(() => ZipCodeSourceColumn);
            }
        }

        /// <summary>
        /// Actions on the User interface.
        /// </summary>
        /// <param name="item">The item.</param>
        public void StepChanged(ListItem item)
        {
            // The item value must be a UiStep, or the cast throws.
            var step = (UiStep)item.Value;
            // Both flags are assigned on every change, so exactly one panel is visible for a known
            // step and none for any other value.
            IsSourceDataVisible = step == UiStep.SourceData;
            IsOutputColumnsVisible = step == UiStep.OutputColumns;
        }

        /// <summary>
        /// Occurs when [request close].
        /// </summary>
        public event EventHandler RequestClose;

        /// <summary>
        /// Gets the close command.
        /// </summary>
        /// <value>
        /// The close command.
        /// </value>
        public ICommand CloseCommand
        {
            get
            {
                // The command is created on first use. CanClose always returns true, so closing is
                // never blocked unless a subclass overrides it.
                return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        /// <summary>
        /// Gets the save command.
        /// </summary>
        public RelayCommand SaveCommand { get; private set; }

        /// <summary>
        /// Determines whether this instance can close the specified obj.
        /// </summary>
        /// <returns>
        ///     <c>true</c> if this instance can close the specified obj; otherwise, <c>false</c>.
        /// </returns>
        public virtual bool CanClose()
        {
            return true;
        }

        /// <summary>
        /// Closes this instance.
        /// </summary>
        public virtual void Close()
        {
            // The handler is copied to a local variable so that an unsubscribe between the null
            // check and the call cannot cause a null invocation.
            var handler = RequestClose;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
                
        /// <summary>
        /// Saves this instance.
        /// </summary>
        private void Save()
        {
            try
            {
                // Validation runs before anything is written, so a failed save leaves the
                // component metadata unchanged.
                var error = Validate();
                if (!string.IsNullOrEmpty(error))
                {
                    _dialogService.ShowMessage(error, "Validation Failed");
                    return;
                }

                IDTSInput100 input = _metaData.InputCollection[0];
                IDTSVirtualInput100 virtualInput = input.GetVirtualInput();

                // The value is written as "#" followed by the lineage ID, which is the format the
                // constructor parses. SetUsageType makes the column a read-only input of the
                // component, so it is available at run time and can be found by name in
                // SaveOutputColumns.
                _metaData.CustomPropertyCollection["Address1 Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", AddressSourceColumn.LineageID);
                _designTimeComponent.SetUsageType(input.ID, virtualInput, AddressSourceColumn.LineageID, DTSUsageType.UT_READONLY);

                // Address2 is optional. When nothing is chosen, an empty string is stored, and the
                // constructor later parses that as 0.
                if (Address2SourceColumn != null)
                {
                    _metaData.CustomPropertyCollection["Address2 Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", Address2SourceColumn.LineageID);
                    _designTimeComponent.SetUsageType(input.ID, virtualInput, Address2SourceColumn.LineageID, DTSUsageType.UT_READONLY);
                }
                else
                {
                    _metaData.CustomPropertyCollection["Address2 Source Column"].Value = string.Empty;
                }

                _metaData.CustomPropertyCollection["City Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", CitySourceColumn.LineageID);
                _designTimeComponent.SetUsageType(input.ID, virtualInput, CitySourceColumn.LineageID, DTSUsageType.UT_READONLY);

                _metaData.CustomPropertyCollection["State Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", StateSourceColumn.LineageID);
                _designTimeComponent.SetUsageType(input.ID, virtualInput, StateSourceColumn.LineageID, DTSUsageType.UT_READONLY);

                _metaData.CustomPropertyCollection["Zip Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", ZipCodeSourceColumn.LineageID);
                _designTimeComponent.SetUsageType(input.ID, virtualInput, ZipCodeSourceColumn.LineageID, DTSUsageType.UT_READONLY);

                // Firm name is optional and is handled in the same way as Address2.
                if (FirmNameSourceColumn != null)
                {
                    _metaData.CustomPropertyCollection["Firm Name Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", FirmNameSourceColumn.LineageID);
                    _designTimeComponent.SetUsageType(input.ID, virtualInput, FirmNameSourceColumn.LineageID, DTSUsageType.UT_READONLY);
                }
                else
                {
                    _metaData.CustomPropertyCollection["Firm Name Source Column"].Value = string.Empty;
                }

                // The enum value itself is stored, and the constructor casts it back.
                _metaData.CustomPropertyCollection["Unverifiable Address Behavior"].Value = UnverifiedAddressBehavior;

                // Output columns are saved after the source columns have been marked as read-only
                // inputs. MapTo looks up input columns by name, and that lookup depends on these
                // usage types already being set.
                SaveOutputColumns();

                input.ErrorRowDisposition = ErrorRowDisposition;

                // The dialog closes only when every step has succeeded. On an exception it stays
                // open, and any metadata changes made up to that point remain.
                Close();
            }
            catch (Exception ex)
            {
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
            }
        }

        /// <summary>
        /// Saves the output columns.
        /// </summary>
        private void SaveOutputColumns()
        {
            // clear any existing custom properties before this proceeds
            foreach (IDTSInputColumn100 inputColumn in _metaData.InputCollection[0].InputColumnCollection)
            {
                // Every custom property on every input column is removed, so the MapTo tags below
                // are rebuilt from scratch. An input column that is no longer mapped loses its
                // tag.
                inputColumn.CustomPropertyCollection.RemoveAll();
            }

            foreach (VerificationOutputColumn column in VerificationOutputColumns)
            {
                // The metadata output column is looked up by the Id held in the list. For default
                // entries this Id is 0, and for MapTo entries it is an input column ID.
                IDTSOutputColumn100 dtsOutputColumn = MetadataHelpers.GetOutputColumnById(_metaData.OutputCollection[0].OutputColumnCollection, column.Id);

                // MapTo passes the input column through, so any output column previously created
                // for this entry is removed.
                if (column.Behavior == ColumnBehavior.MapTo)
                {
                    if (dtsOutputColumn != null)
                    {
                        _metaData.OutputCollection[0].OutputColumnCollection.RemoveObjectByID(dtsOutputColumn.ID);
                    }

                    // The input column is found by name, so column.Name must match a column that
                    // is already an input of the component.
                    IDTSInputColumn100 inputColumn = _metaData.InputCollection[0].InputColumnCollection[column.Name];
                    IDTSCustomProperty100 customProperty = inputColumn.CustomPropertyCollection.GetCustomPropertyInCollection("AddressDataColumn");

                    if (customProperty == null)
                    {
                        customProperty = inputColumn.CustomPropertyCollection.New();
                        customProperty.Name = "AddressDataColumn";
                    }

                    customProperty.Value = column.AddressColumnName;
                    // The Id now points at the input column, so a later save looks up that ID
                    // among the output columns.
                    column.Id = inputColumn.ID;
                }
                else if (column.Behavior == ColumnBehavior.ReMapTo)
                {
                    // With no existing output column, a new one is created and tagged so that the
                    // constructor recognises it as ReMapTo next time.
                    if (dtsOutputColumn == null)
                    {
                        IDTSOutputColumn100 remappedColumn = _metaData.OutputCollection[0].OutputColumnCollection.New();
                        remappedColumn.Name = column.Name;
                        remappedColumn.SetDataTypeProperties(column.DataType, column.Length, column.Precision, column.Scale, column.CodePage);

                        // set custom properties
                        IDTSCustomProperty100 addressDataColumn = remappedColumn.CustomPropertyCollection.New();
                        addressDataColumn.Name = "AddressDataColumn";
                        addressDataColumn.Value = column.AddressColumnName;

                        IDTSCustomProperty100 colBehavior = remappedColumn.CustomPropertyCollection.New();
                        colBehavior.Name = "ColumnBehavior";
                        colBehavior.Value = ColumnBehavior.ReMapTo;
                        // The type converter lets the stored enum value appear by name in the
                        // property grid.
                        colBehavior.TypeConverter = typeof(ColumnBehavior).AssemblyQualifiedName;

                        column.Id = remappedColumn.ID;

                        // The same address column name is untagged from the input columns, so it
                        // is not loaded as both MapTo and ReMapTo on the next open.
                        foreach (IDTSInputColumn100 inputColumn in _metaData.InputCollection[0].InputColumnCollection)
                        {
                            IDTSCustomProperty100 customProperty = inputColumn.CustomPropertyCollection.GetCustomPropertyInCollection("AddressDataColumn");

                            if (customProperty != null && customProperty.Value.ToString() == column.AddressColumnName)
                            {
                                inputColumn.CustomPropertyCollection.RemoveObjectByID(customProperty.ID);
                            }
                        }
                    }
                    else
                    {
                        // An existing output column is changed only when its type, length or code
                        // page differs. Precision and scale are always taken from the existing
                        // column.
                        if (column.CodePage != dtsOutputColumn.CodePage ||
                            column.Length != dtsOutputColumn.Length ||
                            column.DataType != dtsOutputColumn.DataType)
                        {
                            dtsOutputColumn.SetDataTypeProperties(column.DataType, column.Length, dtsOutputColumn.Precision, dtsOutputColumn.Scale, column.CodePage);
                        }

                        if (dtsOutputColumn.Name != column.Name)
                        {
                            dtsOutputColumn.Name = column.Name;
                        }
                    }
                }
                else
                {
                    // NoAction means no output column. One left over from an earlier mapping is
                    // removed.
                    dtsOutputColumn = MetadataHelpers.GetOutputColumnById(_metaData.OutputCollection[0].OutputColumnCollection, column.Id);
                    if (dtsOutputColumn != null)
                    {
                        _metaData.OutputCollection[0].OutputColumnCollection.RemoveObjectByID(dtsOutputColumn.ID);
                    }
                }
            }
        }

        /// <summary>
        /// Validates this instance.
        /// </summary>
        /// <returns>
        /// Message
        /// </returns>
        private string Validate()
        {
            // All problems are collected into one message, one per line. An empty result means the
            // settings are valid.
            string message = string.Empty;

            if (AddressSourceColumn == null)
            {
                message += "Please choose the 'Address1 Source Column'.\n";
            }

            if (CitySourceColumn == null)
            {
                message += "Please choose the 'City Source Column'.\n";
            }

            if (StateSourceColumn == null)
            {
                message += "Please choose the 'State Source Column'.\n";
            }

            if (ZipCodeSourceColumn == null)
            {
                message += "Please choose the 'Zip Code Source Column'.\n";
            }

            // The duplicate and output column checks are appended after the required source
            // checks, so the user sees every problem at once.
            message += CheckForDuplicateNames();

            message += ValidateOutputColumns(VerificationOutputColumns);
            return message;
        }

        /// <summary>
        /// Ui Steps for Address Verification
        /// </summary>
        public enum UiStep
        {
            /// <summary>
            /// The source data
            /// </summary>
            [Description("Source Data")]
            SourceData = 1,  

            /// <summary>
            /// The output columns
            /// </summary>
            [Description("Output Columns")]
            OutputColumns = 2
        }
    }
}
