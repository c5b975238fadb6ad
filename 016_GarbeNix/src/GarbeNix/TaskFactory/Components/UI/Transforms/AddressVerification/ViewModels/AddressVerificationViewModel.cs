/*
 * Backs the editor dialog of an address verification pipeline component. It reads the component's
 * metadata into bindable state, lets the user pick source columns and output behaviour, and writes
 * the choices back on save. The constructor loads the upstream columns, the saved source column
 * lineage ids, the unverified-address behaviour and a merged list of output rows. The source
 * column properties resolve those saved ids lazily against the string-typed input columns. Save
 * validates, stores each chosen source column as a '#lineage' custom property and marks it
 * read-only through the design-time wrapper, rebuilds input and output column metadata from the
 * output rows, then raises RequestClose.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components;
using GarbeNix.TaskFactory.Components.Transforms.AddressVerification;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification.ViewModels
{
    /// <summary>
    /// The constructor fills the editing state from the component metadata. Most list properties
    /// are built on their first read and then cached for the life of the instance.
    /// </summary>
    public class AddressVerificationViewModel : TfViewModelBase
    {
        #region Fields

        /// <summary>
        /// Panel visibility flags. The constructor starts on the source data panel, and StepChanged
        /// turns exactly one of the two step panels on for a known step.
        /// </summary>
        private bool isDatabaseSettingsVisible;
        private bool isOutputColumnsVisible;
        private bool isSourceDataVisible;
        private DTSRowDisposition errorRowDisposition;
        /// <summary>
        /// Source columns that the user picked or that were resolved from saved lineage ids, each
        /// taken from InputColumnsForAddressData. Save writes their lineage ids back to the
        /// component.
        /// </summary>
        private InputColumn address2SourceColumn;
        private InputColumn addressSourceColumn;
        private InputColumn citySourceColumn;
        private InputColumn firmNameSourceColumn;
        private InputColumn stateSourceColumn;
        private InputColumn zipCodeSourceColumn;
        /// <summary>
        /// Mark the optional Address2 and firm name columns as already looked up or set by the
        /// user, so a null value sticks instead of triggering the lookup again on the next read.
        /// </summary>
        private bool address2SourceColumnResolved;
        private bool firmNameSourceColumnResolved;
        /// <summary>
        /// Metadata of the component being edited. Every read and every write in Save goes through
        /// its first input and its first output.
        /// </summary>
        private readonly IDTSComponentMetaData100 metaData;
        /// <summary>
        /// Design-time wrapper from metaData.Instantiate(). Only Save uses it, to change the usage
        /// type of the chosen source columns.
        /// </summary>
        private readonly CManagedComponentWrapper wrapper;
        private List<ListItem> columnBehaviors;
        private readonly ITfDialogService dialogService;
        private List<ListItem> dataTypes;
        private List<ListItem> errorRowDispositions;
        /// <summary>
        /// Snapshot of the upstream columns, taken once by GetColumns in the constructor and never
        /// refreshed while the dialog is open.
        /// </summary>
        private readonly ObservableCollection<InputColumn> inputColumns;
        /// <summary>
        /// String-typed subset of inputColumns, built on its first read. It is the only list the
        /// source column properties search.
        /// </summary>
        private ObservableCollection<InputColumn> inputColumnsForAddressData;
        private RelayCommand closeCommand;
        private ObservableCollection<ListItem> steps;
        private UnverifiedAddressBehavior unverifiedAddressBehavior;
        private List<ListItem> unverifiedAddressBehaviors;
        /// <summary>
        /// Rows edited in the output columns step. UpdateMetaDataColumnsToReflectUserConfig turns
        /// each row into metadata changes according to its Behavior.
        /// </summary>
        private ObservableCollection<VerificationOutputColumn> verificationOutputColumns;

        /// <summary>
        /// Saved lineage ids of the source columns. Each is readonly and is assigned only by the
        /// TryParse calls in the constructor; -1 matches no column.
        /// </summary>
        private readonly int address2LineageId = -1;
        private readonly int addressLineageId = -1;
        private readonly int cityLineageId = -1;
        private readonly int firmNameLineageId = -1;
        private readonly int stateLineageId = -1;
        private readonly int zipCodeLineageId = -1;

        #endregion

        /// <summary>
        /// Leaves every field at its default, with metaData, wrapper and dialogService null, so
        /// members that read metadata or show dialogs need the other constructor.
        /// </summary>
        public AddressVerificationViewModel()
        {
        }

        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public AddressVerificationViewModel(IDTSComponentMetaData100 metaData, ITfDialogService dialogService)
        {
            this.dialogService = dialogService;

            try
            {
                this.metaData = metaData;
                // The wrapper must exist before Save runs, because Save routes every usage type
                // change through it.
                wrapper = metaData.Instantiate();
                // Must run before any source column property is read, since
                // InputColumnsForAddressData filters this list.
                inputColumns = GetColumns();
                errorRowDisposition = metaData.InputCollection[0].ErrorRowDisposition;

                // Each property holds text such as '#12'. Removing '#' gives '12' and the lineage
                // id 12. An absent property yields the default '-1', which matches no column, and
                // text that does not parse makes TryParse leave 0.
                int.TryParse(MetadataHelpers.GetCustomPropertyValueInCollection<string>(metaData.CustomPropertyCollection, "Firm Name Source Column", "-1").Replace("#", ""), out firmNameLineageId);
                int.TryParse(MetadataHelpers.GetCustomPropertyValueInCollection<string>(metaData.CustomPropertyCollection, "Address1 Source Column", "-1").Replace("#", ""), out addressLineageId);
                int.TryParse(MetadataHelpers.GetCustomPropertyValueInCollection<string>(metaData.CustomPropertyCollection, "Address2 Source Column", "-1").Replace("#", ""), out address2LineageId);
                int.TryParse(MetadataHelpers.GetCustomPropertyValueInCollection<string>(metaData.CustomPropertyCollection, "City Source Column", "-1").Replace("#", ""), out cityLineageId);
                int.TryParse(MetadataHelpers.GetCustomPropertyValueInCollection<string>(metaData.CustomPropertyCollection, "State Source Column", "-1").Replace("#", ""), out stateLineageId);
                int.TryParse(MetadataHelpers.GetCustomPropertyValueInCollection<string>(metaData.CustomPropertyCollection, "Zip Source Column", "-1").Replace("#", ""), out zipCodeLineageId);

                // The value is stored as an int and cast to the enum, falling back to the runtime's default
                // when the property is absent.
                unverifiedAddressBehavior = (UnverifiedAddressBehavior) MetadataHelpers.GetCustomPropertyValueInCollection<int>(metaData.CustomPropertyCollection, "Unverifiable Address Behavior", (int) UnverifiedAddressBehavior.RedirectUnverifiedToUnverifiedOutput);

                // Needs metaData already assigned. The returned list is wrapped in an
                // ObservableCollection so the grid sees rows added or removed later.
                verificationOutputColumns = new ObservableCollection<VerificationOutputColumn>(GetOutputColumns());

                // Opens on the source data step, which is the first entry of UiSteps.
                IsSourceDataVisible = true;

                // Created only after everything above has loaded, so an exception thrown earlier
                // leaves SaveCommand null.
                SaveCommand = new RelayCommand(Save);
            }
            catch (Exception exc)
            {
                // Load errors are shown through the dialog service and then swallowed. The
                // instance keeps whatever state had been set before the failure.
                dialogService.ShowErrorMessage(exc.Message, "Error");
            }
        }

        #region Data Binding Properties

        /// <summary>
        /// Assigning a new collection notifies bindings. Additions and removals inside the
        /// collection are reported by the ObservableCollection itself.
        /// </summary>
        public ObservableCollection<VerificationOutputColumn> VerificationOutputColumns
        {
            get { return verificationOutputColumns; }
            set
            {
                verificationOutputColumns = value;
                RaisePropertyChanged(() => VerificationOutputColumns);
            }
        }

        /// <summary>
        /// Appends a DoNotOutput row for each name in a fixed list of verification result fields
        /// that no existing row already uses as its AddressColumnName. This lets the user switch
        /// any unmapped field to an output later.
        /// </summary>
        private void AddReportingCarrierRouteCacheColumns(ref List<VerificationOutputColumn> outputColumns)
        {
            // Each tuple is (name, length, SSIS data type). The length is 0 for the fixed-size
            // types DT_I1 and DT_BOOL and 255 or smaller for DT_WSTR.
            var cacheColumns = new List<Tuple<string, int, DataType>>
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
                new Tuple<string, int, DataType>("ZipMoveMatch", 0, DataType.DT_BOOL)
            };

            // Alias of the list that the loop below appends to, so the filter always checks the
            // list as it currently stands.
            var existingColumns = outputColumns;
            // Where is evaluated lazily, so each check sees rows added earlier in this same loop.
            // A name listed twice, such as City or ResponseCode, is therefore added once, with the
            // type and length of its first entry; ResponseCode comes out as DT_I1 with length 0.
            foreach (var cacheColumn in cacheColumns.Where(cacheColumn => existingColumns.FirstOrDefault(c => c.AddressColumnName == cacheColumn.Item1) == null))
            {
                // Cache columns start as DoNotOutput with precision, scale, code page and id all 0. An
                // id of 0 marks a column that has no metadata column behind it yet.
                outputColumns.Add(new VerificationOutputColumn(cacheColumn.Item1,
                    ColumnBehavior.DoNotOutput, cacheColumn.Item1, cacheColumn.Item3, cacheColumn.Item2, 0, 0, 0, 0));
            }
        }

        /// <summary>
        /// Reads the virtual input, which lists every upstream column whether or not it is
        /// selected. It copies each column's name, lineage id and data type into a new InputColumn.
        /// </summary>
        private ObservableCollection<InputColumn> GetColumns()
        {
            var input = metaData.InputCollection[0].GetVirtualInput();
            var columns = new ObservableCollection<InputColumn>();

            var membersOfInput = input.VirtualInputColumnCollection.Cast<IDTSVirtualInputColumn100>();

            foreach (var column in membersOfInput.Select(c => new InputColumn
            {
                Name = c.Name,
                LineageID = c.LineageID,
                DataType = c.DataType
            }))
            {
                columns.Add(column);
            }

            return columns;
        }

        private string GetMissingOutputColumnNames()
        {
            //Validate that no column names are the same, and be able to properly tell the user which ones are the same 
            //in the error message.

            var columns = VerificationOutputColumns;
            // Groups the rows by the row objects' own equality. Each key that occurs more than
            // once is listed once in the message, joined with commas, using its ToString.
            var outputColumnsWithSameName = columns.GroupBy(c => c)
                .Where(c => c.Count() > 1)
                .Select(c => c.Key)
                .ToList();

            // An empty string means no duplicates; Validate then adds nothing for this check.
            return outputColumnsWithSameName.Any() //if there are any names that are the same
                ? string.Format(CultureInfo.InvariantCulture, "The following column(s) have the same column name '{0}'", string.Join(",", outputColumnsWithSameName)) //show output message
                : string.Empty; //otherwise empty
        }

        /// <summary>
        /// Gets the list of output columns from the mapped input columns, the added output columns and the remaining cache columns.
        /// </summary>
        /// <returns></returns>
        private List<VerificationOutputColumn> GetOutputColumns()
        {
            // Rows come from three sources in a fixed order: mapped input columns first, then
            // added output columns, then cache fields.
            var outputColumns = new List<VerificationOutputColumn>();

            // An input column whose AddressDataColumn property has a value becomes a ReplaceColumn
            // row. The row carries the input column's id and lineage id, plus its type properties.
            foreach (IDTSInputColumn100 column in metaData.InputCollection[0].InputColumnCollection)
            {
                var inputAddressColumn = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection,
                    "AddressDataColumn");

                if (MetadataHelpers.DoesPropertyHaveValue(inputAddressColumn))
                {
                    var addColumn = new VerificationOutputColumn(inputAddressColumn.Value.ToString(),
                        ColumnBehavior.ReplaceColumn, column.Name, column.DataType, column.Length,
                        column.Precision, column.Scale, column.CodePage, column.ID)
                    {
                        LineageId = column.LineageID
                    };
                    outputColumns.Add(addColumn);
                }
            }
            // An output column with an AddressDataColumn value becomes an AddNewColumn row keyed
            // by the output column's id. Output columns without that value never enter the grid,
            // so Save leaves them as they are.
            foreach (IDTSOutputColumn100 outputColumn in metaData.OutputCollection[0].OutputColumnCollection)
            {
                var addressColumnName = MetadataHelpers.GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection,
                    "AddressDataColumn");
                if (!MetadataHelpers.DoesPropertyHaveValue(addressColumnName))
                {
                    //If this output column does not have a corresponding mapped address data column - do not add it.
                    continue;
                }

                var column = new VerificationOutputColumn(addressColumnName.Value.ToString(),
                    ColumnBehavior.AddNewColumn, outputColumn.Name, outputColumn.DataType, outputColumn.Length,
                    outputColumn.Precision, outputColumn.Scale, outputColumn.CodePage, outputColumn.ID);
                outputColumns.Add(column);
            }

            // Cache rows come last, so they only fill names the two loops above did not claim. For
            // example, when City is mapped as ReplaceColumn, no cache row named City is added.
            AddReportingCarrierRouteCacheColumns(ref outputColumns);

            return outputColumns;
        }

        /// <summary>
        /// Optional source column. Unlike the required ones, its null result is kept once resolved,
        /// so clearing it in the UI stays cleared.
        /// </summary>
        public InputColumn Address2SourceColumn
        {
            get
            {
                if (address2SourceColumn != null || address2SourceColumnResolved)
                    return address2SourceColumn;

                // The saved lineage id is resolved once. After that, or after the user sets a
                // value (including null), the backing field is returned as is.
                address2SourceColumn = InputColumnsForAddressData.FirstOrDefault(c => c.LineageID == address2LineageId);
                address2SourceColumnResolved = true;

                return address2SourceColumn;
            }

            set
            {
                address2SourceColumnResolved = true;
                address2SourceColumn = value;
                RaisePropertyChanged(() => Address2SourceColumn);
            }
        }

        /// <summary>
        /// Required source column without a resolved flag. While the field is null, every read
        /// repeats the lookup by the saved lineage id.
        /// </summary>
        public InputColumn AddressSourceColumn
        {
            get
            {
                if (addressSourceColumn != null)
                    return addressSourceColumn;

                addressSourceColumn =
                    InputColumnsForAddressData.FirstOrDefault(c => c.LineageID == addressLineageId);

                return addressSourceColumn;
            }

            set
            {
                addressSourceColumn = value;
                RaisePropertyChanged(() => AddressSourceColumn);
            }
        }

        public InputColumn CitySourceColumn
        {
            get
            {
                if (citySourceColumn != null)
                    return citySourceColumn;

                citySourceColumn = InputColumnsForAddressData.FirstOrDefault(c => c.LineageID == cityLineageId);

                return citySourceColumn;
            }

            set
            {
                citySourceColumn = value;
                RaisePropertyChanged(() => CitySourceColumn);
            }
        }

        /// <summary>
        /// Built on first read from every ColumnBehavior member, with nothing excluded.
        /// </summary>
        public List<ListItem> ColumnBehaviors
        {
            get
            {
                if (columnBehaviors == null)
                {
                    columnBehaviors = GetListOfItemsFromEnum(typeof(ColumnBehavior), null);
                }

                return columnBehaviors;
            }
        }

        /// <summary>
        /// Built once. The data types listed by GetDataTypesToExclude are left out of the choices.
        /// </summary>
        public List<ListItem> DataTypes
        {
            get
            {
                if (dataTypes != null)
                    return dataTypes;

                int[] typesToExclude = GetDataTypesToExclude();

                dataTypes = GetListOfItemsFromEnum(typeof(DataType), typesToExclude);

                return dataTypes;
            }
        }

        /// <summary>
        /// Loaded from the first input in the constructor and written back to it near the end of
        /// Save.
        /// </summary>
        public DTSRowDisposition ErrorRowDisposition
        {
            get { return errorRowDisposition; }
            set
            {
                errorRowDisposition = value;
                RaisePropertyChanged(() => ErrorRowDisposition);
            }
        }

        public List<ListItem> ErrorRowDispositions
        {
            get
            {
                if (errorRowDispositions == null)
                {
                    errorRowDispositions = GetListOfItemsFromEnum(typeof(DTSRowDisposition), null);
                }

                return errorRowDispositions;
            }
        }

        public InputColumn FirmNameSourceColumn
        {
            get
            {
                if (firmNameSourceColumn != null || firmNameSourceColumnResolved)
                    return firmNameSourceColumn;

                firmNameSourceColumn = InputColumnsForAddressData.FirstOrDefault(c => c.LineageID == firmNameLineageId);
                firmNameSourceColumnResolved = true;

                return firmNameSourceColumn;
            }

            set
            {
                firmNameSourceColumnResolved = true;
                firmNameSourceColumn = value;
                RaisePropertyChanged(() => FirmNameSourceColumn);
            }
        }

        /// <summary>
        /// Only DT_WSTR and DT_STR columns can be chosen as address sources. A saved lineage id
        /// that points at a column of another type resolves to null, and for a required column
        /// Validate then asks the user to choose it again.
        /// </summary>
        public ObservableCollection<InputColumn> InputColumnsForAddressData
        {
            get
            {
                if (inputColumnsForAddressData != null)
                    return inputColumnsForAddressData;

                inputColumnsForAddressData = new ObservableCollection<InputColumn>();

                foreach (var item in inputColumns.Where(c => c.DataType == DataType.DT_WSTR || c.DataType == DataType.DT_STR))
                {
                    inputColumnsForAddressData.Add(item);
                }
                return inputColumnsForAddressData;
            }
        }

        public bool IsDatabaseSettingsVisible
        {
            get { return isDatabaseSettingsVisible; }
            set
            {
                // Equal values return early, so re-selecting the current state raises no change
                // notification; the two setters below follow the same rule.
                if (isDatabaseSettingsVisible == value)
                    return;

                isDatabaseSettingsVisible = value;
                RaisePropertyChanged(() => IsDatabaseSettingsVisible);
            }
        }

        public bool IsOutputColumnsVisible
        {
            get { return isOutputColumnsVisible; }
            set
            {
                if (isOutputColumnsVisible == value)
                    return;

                isOutputColumnsVisible = value;
                RaisePropertyChanged(() => IsOutputColumnsVisible);
            }
        }

        public bool IsSourceDataVisible
        {
            get { return isSourceDataVisible; }
            set
            {
                if (isSourceDataVisible == value)
                    return;

                isSourceDataVisible = value;
                RaisePropertyChanged(() => IsSourceDataVisible);
            }
        }

        public InputColumn StateSourceColumn
        {
            get
            {
                if (stateSourceColumn != null)
                    return stateSourceColumn;

                stateSourceColumn = InputColumnsForAddressData.FirstOrDefault(c => c.LineageID == stateLineageId);

                return stateSourceColumn;
            }

            set
            {
                stateSourceColumn = value;
                RaisePropertyChanged(() => StateSourceColumn);
            }
        }

        /// <summary>
        /// Each ListItem value is a UiStep member, which StepChanged casts back.
        /// </summary>
        public ObservableCollection<ListItem> UiSteps
        {
            get
            {
                if (steps != null)
                    return steps;

                steps = new ObservableCollection<ListItem>
                {
                    new ListItem(@"Source Data", UiStep.SourceData),
                    new ListItem(@"Output Columns", UiStep.OutputColumns)
                };

                return steps;
            }
        }

        public UnverifiedAddressBehavior UnverifiedAddressBehavior
        {
            get { return unverifiedAddressBehavior; }
            set
            {
                if (unverifiedAddressBehavior == value)
                    return;

                unverifiedAddressBehavior = value;
                // Raised by property name string rather than by expression, unlike the other
                // setters here.
                RaisePropertyChanged("UnverifiedAddressBehavior");
            }
        }

        public List<ListItem> UnverifiedAddressBehaviors
        {
            get
            {
                // Built once from all UnverifiedAddressBehavior members.
                return unverifiedAddressBehaviors ??
                       (unverifiedAddressBehaviors = GetListOfItemsFromEnum(typeof(UnverifiedAddressBehavior), null));
            }
        }

        public InputColumn ZipCodeSourceColumn
        {
            get
            {
                if (zipCodeSourceColumn != null)
                    return zipCodeSourceColumn;

                zipCodeSourceColumn = InputColumnsForAddressData.FirstOrDefault(c => c.LineageID == zipCodeLineageId);

                return zipCodeSourceColumn;
            }

            set
            {
                zipCodeSourceColumn = value;
                RaisePropertyChanged(() => ZipCodeSourceColumn);
            }
        }

        public void StepChanged(ListItem item)
        {
            // item.Value must be a boxed UiStep, as in UiSteps; any other boxed type throws on
            // this cast.
            var step = (UiStep) item.Value;

            // After a known step exactly one panel is visible, and a step value outside the enum
            // hides both.
            IsSourceDataVisible = step == UiStep.SourceData;
            IsOutputColumnsVisible = step == UiStep.OutputColumns;
        }

        /// <summary>
        ///     Occurs when the window is about to close.
        /// </summary>
        public event EventHandler RequestClose;

        public ICommand CloseCommand
        {
            // Created on first read. It runs Close only when CanClose allows it.
            get { return closeCommand ?? (closeCommand = new RelayCommand(Close, CanClose)); }
        }

        public RelayCommand SaveCommand { get; private set; }

        public virtual bool CanClose()
        {
            // Always true here, so CloseCommand can always run.
            return true;
        }

        public virtual void Close()
        {
            // Does nothing when no handler is attached to RequestClose.
            if (RequestClose != null)
                RequestClose(this, EventArgs.Empty);
        }

        /// <summary>
        ///     Enumerates the UI steps.
        /// </summary>
        public enum UiStep
        {
            /// <summary>
            ///     The source data step (the first step)
            /// </summary>
            [Description(@"Source Data")] SourceData = 1,

            /// <summary>
            ///     The output columns step (the second step)
            /// </summary>
            [Description(@"Output Columns")] OutputColumns = 2
        }

        #endregion

        #region Save

        /// <summary>
        ///     Method to handle saving the components properties
        /// </summary>
        private void Save()
        {
            // An exception from any metadata call stops the save partway through and is reported
            // by the catch below. Writes made before the failure are not undone.
            try
            {
                // Runs before any metadata is touched, so nothing is written while required
                // columns are missing or output rows fail validation.
                var validationResult = Validate();

                if (!string.IsNullOrEmpty(validationResult))
                {
                    dialogService.ShowMessage(validationResult, "Validation Failed");
                    return;
                }

                // All source column work happens on the first input. Its virtual input is what
                // SetUsageType takes when selecting an upstream column by lineage id.
                var input = metaData.InputCollection[0];
                var virtualInput = input.GetVirtualInput();

                #region Check/Set the Source Input Columns

                //addresses

                metaData.CustomPropertyCollection["Address1 Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", AddressSourceColumn.LineageID);

                // Validate guarantees the address, city, state and zip columns are non-null at
                // this point. Marking a column read-only selects it into the input, and the
                // ReplaceColumn name lookup later relies on that. Lineage 12 is stored as '#12',
                // the form the constructor parses.
                wrapper.SetUsageType(input.ID, virtualInput, AddressSourceColumn.LineageID, DTSUsageType.UT_READONLY);

                // Address2 is optional. When none is chosen the property is emptied and no usage
                // type is changed.
                if (Address2SourceColumn != null)
                {
                    metaData.CustomPropertyCollection["Address2 Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", Address2SourceColumn.LineageID);

                    wrapper.SetUsageType(input.ID, virtualInput, Address2SourceColumn.LineageID, DTSUsageType.UT_READONLY);
                }
                else
                {
                    metaData.CustomPropertyCollection["Address2 Source Column"].Value = string.Empty;
                }

                //city
                metaData.CustomPropertyCollection["City Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", CitySourceColumn.LineageID);

                wrapper.SetUsageType(input.ID, virtualInput, CitySourceColumn.LineageID, DTSUsageType.UT_READONLY);

                //state
                metaData.CustomPropertyCollection["State Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", StateSourceColumn.LineageID);

                wrapper.SetUsageType(input.ID, virtualInput, StateSourceColumn.LineageID, DTSUsageType.UT_READONLY);

                //zip
                metaData.CustomPropertyCollection["Zip Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", ZipCodeSourceColumn.LineageID);

                wrapper.SetUsageType(input.ID, virtualInput, ZipCodeSourceColumn.LineageID, DTSUsageType.UT_READONLY);

                // Firm name follows the same optional rule as Address2.
                if (FirmNameSourceColumn != null)
                {
                    metaData.CustomPropertyCollection["Firm Name Source Column"].Value = string.Format(CultureInfo.InvariantCulture, "#{0}", FirmNameSourceColumn.LineageID);

                    wrapper.SetUsageType(input.ID, virtualInput, FirmNameSourceColumn.LineageID, DTSUsageType.UT_READONLY);
                }
                else
                {
                    metaData.CustomPropertyCollection["Firm Name Source Column"].Value = string.Empty;
                }

                #endregion

                // Stored as the enum value; the constructor reads this property back as an int.
                metaData.CustomPropertyCollection["Unverifiable Address Behavior"].Value = UnverifiedAddressBehavior;

                #region Check/Set the Output Columns

                // This must run after the source columns are set to read-only above. The
                // ReplaceColumn branch looks up input columns by name, and that lookup only finds
                // columns already added to the input. A name that cannot be found throws, and
                // Save's catch shows the error.
                UpdateMetaDataColumnsToReflectUserConfig();

                #endregion

                // Set only after the column updates succeed, so a failure above leaves the input's
                // disposition unchanged.
                input.ErrorRowDisposition = ErrorRowDisposition;

                // Raises RequestClose only after every write above has succeeded.
                Close();
            }
            catch (Exception exc)
            {
                dialogService.ShowErrorMessage(exc.Message, "Error Occurred");
            }
        }

        /// <summary>
        /// This method is used to check if the MetaData has all of the columns that the user has selected. E.g., if the user adds or removes specific columns.
        /// </summary>
        private void UpdateMetaDataColumnsToReflectUserConfig()
        {
            //The wrapper component does not have any mechanism to remove column names that are not actually used anymore. 
            //This loop removes the AddressDataColumn property in the MetaData, which is used to map the address data columns from the transformation.
            //The following loop adds the columns back to the collection if the user is still using the column.
            foreach (IDTSInputColumn100 column in metaData.InputCollection[0].InputColumnCollection)
            {
                // Every custom property on every input column is cleared here, not only
                // AddressDataColumn. The ReplaceColumn branch below writes back AddressDataColumn
                // for the columns still in use, so the input side ends up holding only the current
                // mappings.
                column.CustomPropertyCollection.RemoveAll(); //using the ForEach here doesn't work because it is a collection is a pipeline wrapper.
            }

            // inputColumn holds the output column whose ID equals the row's Id, or null. For an
            // AddNewColumn row this is the column created by an earlier save.
            foreach (var outputColumn in VerificationOutputColumns)
            {
                var inputColumn = MetadataHelpers.GetOutputColumnById(metaData.OutputCollection[0].OutputColumnCollection, outputColumn.Id);
                if (outputColumn.Behavior == ColumnBehavior.ReplaceColumn) //this block will take care of the passed through address columns
                {
                    if (inputColumn != null) //If we previously added the column and had selected "ADD", remove it and map the input to the output
                    {
                        metaData.OutputCollection[0].OutputColumnCollection.RemoveObjectByID(inputColumn.ID);
                    }

                    //Get the input column and update the mapping.
                    var mappedColumn = metaData.InputCollection[0].InputColumnCollection[outputColumn.Name];
                    // The input column named by the row gets its AddressDataColumn back. Because
                    // the first loop cleared every input property, the property exists here only
                    // if an earlier row in this loop mapped the same input column, and in that
                    // case its value is overwritten.
                    var addressDataColumnProperty = MetadataHelpers.GetCustomPropertyInCollection(mappedColumn.CustomPropertyCollection, "AddressDataColumn");
                    if (addressDataColumnProperty == null)
                    {
                        addressDataColumnProperty = mappedColumn.CustomPropertyCollection.New();
                        addressDataColumnProperty.Name = "AddressDataColumn";
                    }

                    addressDataColumnProperty.Value = outputColumn.AddressColumnName;

                    // The id now refers to the input column, so the next launch rebuilds this row
                    // as ReplaceColumn from the input side rather than from the output collection.
                    outputColumn.Id = mappedColumn.ID; //update the output columns id to reflect the lineage/ID of the column so we can remove it in the next time the UI is launched if reflecting the user's choices
                }

                if (outputColumn.Behavior == ColumnBehavior.AddNewColumn)
                {
                    if (inputColumn == null) //If the output column does not exist - create the column and set its' properties.
                    {
                        //It's new, create it.
                        var addedOutputColumn = metaData.OutputCollection[0].OutputColumnCollection.New();
                        addedOutputColumn.Name = outputColumn.Name;
                        // Length, precision, scale and code page come from the row. For a cache
                        // row, precision, scale and code page are all 0, and length is 0 or the
                        // list's value.
                        addedOutputColumn.SetDataTypeProperties(outputColumn.DataType, outputColumn.Length,
                            outputColumn.Precision, outputColumn.Scale, outputColumn.CodePage);

                        IDTSCustomProperty100 addressDataColumnProperty = addedOutputColumn.CustomPropertyCollection.New();
                        addressDataColumnProperty.Name = "AddressDataColumn";
                        addressDataColumnProperty.Value = outputColumn.AddressColumnName;

                        // The TypeConverter holds the enum's assembly-qualified name, so the
                        // stored value is typed as ColumnBehavior in the property.
                        IDTSCustomProperty100 keyColumnProperty = addedOutputColumn.CustomPropertyCollection.New();
                        keyColumnProperty.Name = "ColumnBehavior";
                        keyColumnProperty.Value = ColumnBehavior.AddNewColumn;
                        keyColumnProperty.TypeConverter = typeof(ColumnBehavior).AssemblyQualifiedName;

                        outputColumn.Id = addedOutputColumn.ID; //update the output columns id to reflect the lineage/ID of the column so we can remove it in the next time the UI is launched if reflecting the user's choices

                        //If the output column was an imputed address column, the UI may have added the column again once before. Remove it so we don't have duplicates.
                        foreach (IDTSInputColumn100 existingInputColumn in metaData.InputCollection[0].InputColumnCollection)
                        {
                            // After the first loop, an input column has an AddressDataColumn
                            // property only if a ReplaceColumn row earlier in this loop wrote it.
                            // A match on the same address field is removed so that field maps only
                            // to the new output column.
                            var existingAddressDataColumnProperty = MetadataHelpers.GetCustomPropertyInCollection(existingInputColumn.CustomPropertyCollection, "AddressDataColumn");
                            if (existingAddressDataColumnProperty != null)
                            {
                                if (existingAddressDataColumnProperty.Value.ToString() == outputColumn.AddressColumnName)
                                {
                                    existingInputColumn.CustomPropertyCollection.RemoveObjectByID(existingAddressDataColumnProperty.ID);
                                }
                            }
                        }
                    }
                    else
                    {
                        //if the column exists - just check the properties to make sure they haven't changed
                        if (outputColumn.CodePage != inputColumn.CodePage || outputColumn.Length != inputColumn.Length
                            ||
                            outputColumn.DataType != inputColumn.DataType)
                        {
                            // Only a change in code page, length or type resets the type
                            // properties, and precision and scale are kept from the existing
                            // column. For example, a DT_WSTR column of length 255 edited to 50 is
                            // reset to length 50 with the row's code page.
                            inputColumn.SetDataTypeProperties(outputColumn.DataType, outputColumn.Length,
                                inputColumn.Precision, inputColumn.Scale, outputColumn.CodePage);
                        }

                        if (inputColumn.Name != outputColumn.Name)
                        {
                            // Renames only when the name differs, so an unchanged column keeps its
                            // metadata untouched.
                            inputColumn.Name = outputColumn.Name;
                        }
                    }
                }

                // DoNotOutput only removes a column that already exists in the output. Cache rows that
                // were never added have nothing to remove.
                if (outputColumn.Behavior == ColumnBehavior.DoNotOutput) //if the oputput column is to be ignored, delete it from the metadata
                {
                    if (inputColumn != null) //If we previously added the column and had selected "ADD", remove it
                    {
                        metaData.OutputCollection[0].OutputColumnCollection.RemoveObjectByID(inputColumn.ID);
                    } 
                }
            }
        }

        /// <summary>
        /// This method is used to check if the user has mapped at least the source address columns
        /// </summary>
        /// <returns></returns>
        private string Validate()
        {
            // Each missing required column adds one line; Address2 and firm name are optional and
            // are not checked. For example, missing City and Zip gives two lines, which Save shows
            // together in one message.
            var build = string.Empty;

            if (AddressSourceColumn == null)
                build += "Please choose the 'Address1 Source Column'.\n";

            if (CitySourceColumn == null)
                build += "Please choose the 'City Source Column'.\n";

            if (StateSourceColumn == null)
                build += "Please choose the 'State Source Column'.\n";

            if (ZipCodeSourceColumn == null)
                build += "Please choose the 'Zip Code Source Column'.\n";

            // The duplicate-name text ends without a line break, so whatever ValidateOutputColumns
            // returns follows it directly.
            var outputColumnsWithSameName = GetMissingOutputColumnNames();
            if (!string.IsNullOrEmpty(outputColumnsWithSameName))
            {
                build += outputColumnsWithSameName;
            }

            // Any non-empty result makes Save show the whole text and stop before writing.
            build += ValidateOutputColumns(VerificationOutputColumns);
            return build;
        }
        #endregion
    }
}
