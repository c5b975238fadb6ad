/*
 * Backs an editor for a ComparisonManifest's three lists of column pairings: key mappings with a
 * sort direction per side, value comparison mappings, and aggregate comparison mappings. The
 * constructor copies each manifest list into an observable list, and every later add, replace or
 * delete applies the same index change to both lists so they stay aligned. Commands move Page
 * between the main list and an add page; the Edit commands preload that page from the selected
 * mapping and set InEditMode, so the matching Add command replaces the mapping instead of
 * appending. Choosing a left or right column recomputes the offered comparison and aggregation
 * types from the two columns' type names. Each saved change ends with the abstract
 * OnCommitRequired, which hands control to the derived class.
 */
namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    using System;
    using System.Collections.ObjectModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Xml.Linq;

    using GalaSoft.MvvmLight.Command;

    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Sql;
    using GarbeNix.Common.Sql.RowStoreGrid;
    using GarbeNix.LegiTest.Core.Helper;
    using GarbeNix.LegiTest.DataComparison.Aggregation;
    using GarbeNix.LegiTest.DataComparison.Comparison;
    using GarbeNix.UI.Dialog;
    using GarbeNix.UI.Helper;

    /// <summary>
    /// Derived classes must supply OnCommitRequired, and may set the starting page with
    /// SetDefaultPage and react to IsBusy through OnBusyChanged.
    /// </summary>
    public abstract class ComparisonManifestEditorBase : MessengerViewModel
    {
        /// <summary>
        /// Kept for ShowToastWarning, which passes it to TimedCall so the warning is cleared
        /// through the dispatcher this view model was built with.
        /// </summary>
        private readonly IDispatcher _dispatcher;

        /// <summary>
        /// Names passed to RaisePropertyChanged by the matching setters below; each must equal its
        /// property's name for bound controls to pick up the change.
        /// </summary>
        private const string SelectedLeftColumnPropertyName = "SelectedLeftColumn";

        private const string SelectedRightColumnPropertyName = "SelectedRightColumn";

        private const string LeftColumnDescendingPropertyName = "LeftColumnDescending";

        private const string RightColumnDescendingPropertyName = "RightColumnDescending";

        private const string SelectedAggregationTypePropertyName = "SelectedAggregationType";

        private const string SelectedValueComparisonTypePropertyName = "SelectedValueComparisonType";

        private const string CanEnterTolerancePropertyName = "CanEnterTolerance";

        private const string TolerancePropertyName = "Tolerance";

        private const string CanEnterStringOptionsPropertyName = "CanEnterStringOptions";

        private const string IgnoreCasePropertyName = "IgnoreCase";

        private const string TrimSpacesPropertyName = "TrimSpaces";

        private const string IgnoreLineEndingsPropertyName = "IgnoreLineEndings";

        private const string SelectedKeyColumnMappingPropertyName = "SelectedKeyColumnMapping";

        private const string SelectedComparisonColumnMappingPropertyName = "SelectedComparisonColumnMapping";

        private const string SelectedAggregateComparisonColumnMappingPropertyName = "SelectedAggregateComparisonColumnMapping";

        private const string PagePropertyName = "Page";

        private const string IsBusyPropertyName = "IsBusy";

        /// <summary>
        /// Chooses the branch that RecalculateAvailableValueComparisonTypes takes: true for the
        /// aggregate page, false for the comparison page. Only the aggregate and comparison Show
        /// and Edit methods set it, so the key-column paths run with whatever value an earlier page
        /// left.
        /// </summary>
        private bool _editingAggregate;

        /// <summary>
        /// The two column choices are shared by the key, comparison and aggregate pages; every Show
        /// and Edit method overwrites them before switching page.
        /// </summary>
        private GridColumn _selectedLeftColumn;

        private GridColumn _selectedRightColumn;

        private bool _leftColumnDescending;

        private bool _rightColumnDescending;

        /// <summary>
        /// Nullable so the page can show no choice; filled in by the recalculation or by
        /// EditAggregateColumn.
        /// </summary>
        private AggregationType? _selectedAggregationType;

        private ValueComparisonType? _selectedValueComparisonType;

        /// <summary>
        /// Derived from SelectedValueComparisonType by its setter, not set directly by the methods
        /// here.
        /// </summary>
        private bool _canEnterTolerance;

        private double _tolerance;

        private bool _canEnterStringOptions;

        private bool _ignoreCase;

        private bool _trimSpaces;

        private bool _ignoreLineEndings;

        /// <summary>
        /// The three selected mappings come from the view lists and are what the Edit and Delete
        /// commands act on.
        /// </summary>
        private KeyColumnMapping _selectedKeyColumnMapping;

        private ComparisonColumnMapping _selectedComparisonColumnMapping;

        private AggregatedComparisonColumnMapping _selectedAggregateComparisonColumnMapping;

        /// <summary>
        /// Backs IsBusy; no method in this class changes it.
        /// </summary>
        private bool _isBusy;

        /// <summary>
        /// Current editor page; SetDefaultPage writes it without notification, the Page setter with
        /// notification.
        /// </summary>
        private ComparisonManifestEditorPage _page;

        /// <summary>
        /// True while an Edit command has preloaded the page, so the Add methods replace the
        /// selected mapping in place rather than append; exposed through EditModeText.
        /// </summary>
        private bool _inEditMode;

        /// <summary>
        /// A null manifest becomes a new empty one and null column sequences become empty lists, so
        /// the code below does not null-check Manifest, LeftColumns or RightColumns.
        /// </summary>
        protected ComparisonManifestEditorBase(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ComparisonManifest manifest, System.Collections.Generic.IEnumerable<GridColumn> leftColumns, System.Collections.Generic.IEnumerable<GridColumn> rightColumns)
            : base(token, dispatcher, dialogProvider)
        {
            this._dispatcher = dispatcher;

            this.ShowAddKeyColumnCommand = new RelayCommand(this.ShowAddKeyColumn);

            this.ShowAddComparisonColumnCommand = new RelayCommand(this.ShowAddComparisonColumn);

            this.ShowAddAggregateColumnCommand = new RelayCommand(this.ShowAddAggregateColumn);

            // Edit and Delete commands can execute only with a matching selection, and the methods
            // they run dereference that selection without checking it.
            this.EditKeyColumnCommand = new RelayCommand(
                this.EditKeyColumn,
                () => this.SelectedKeyColumnMapping != null);

            this.EditComparisonColumnCommand = new RelayCommand(
                this.EditComparisonColumn,
                () => this.SelectedComparisonColumnMapping != null);

            this.EditAggregateColumnCommand = new RelayCommand(
                this.EditAggregateColumn,
                () => this.SelectedAggregateComparisonColumnMapping != null);

            this.DeleteKeyColumnCommand = new RelayCommand(
                this.DeleteKeyColumn,
                () => this.SelectedKeyColumnMapping != null);

            this.DeleteComparisonColumnCommand = new RelayCommand(
                this.DeleteComparisonColumn,
                () => this.SelectedComparisonColumnMapping != null);

            this.DeleteAggregateColumnCommand = new RelayCommand(
                this.DeleteAggregateColumn,
                () => this.SelectedAggregateComparisonColumnMapping != null);

            this.AddKeyColumnCommand = new RelayCommand(this.AddKeyColumn);

            this.ReturnToMainPageCommand = new RelayCommand(this.ReturnToMainPage);

            this.AddComparisonColumnCommand = new RelayCommand(this.AddComparisonColumn);

            this.AddAggregateColumnCommand = new RelayCommand(this.AddAggregateColumn);

            this.Manifest = manifest ?? new ComparisonManifest();

            // The observable lists start with the same mapping instances, in the same order, as
            // the manifest's lists; the Add, Edit and Delete methods rely on this by using one
            // index for both.
            this.KeyColumnMappings = new ObservableCollection<KeyColumnMapping>(this.Manifest.KeyColumnMappings);

            this.ComparisonColumnMappings = new ObservableCollection<ComparisonColumnMapping>(this.Manifest.ComparisonColumnMappings);

            this.AggregateComparisonColumnMappings = new ObservableCollection<AggregatedComparisonColumnMapping>(this.Manifest.AggregateComparisonColumnMappings);

            this.LeftColumns = new ObservableCollection<GridColumn>(leftColumns ?? Enumerable.Empty<GridColumn>());

            this.RightColumns = new ObservableCollection<GridColumn>(rightColumns ?? Enumerable.Empty<GridColumn>());

            // Both offered-type lists start empty; only RecalculateAvailableValueComparisonTypes
            // adds to them, so they fill once a column selection changes.
            this.AvailableValueComparisonTypes = new ObservableCollection<ValueComparisonType>();
            this.AvailableAggregationTypes = new ObservableCollection<AggregationType>();
        }

        protected ComparisonManifest Manifest { get; private set; }

        /// <summary>
        /// Leaves the add page without saving and discards its choices; an override that skips this
        /// base call leaves the previous selections in place.
        /// </summary>
        protected virtual void ReturnToMainPage()
        {
            this.Page = ComparisonManifestEditorPage.MainEdit;

            // Clear old values.
            this.SelectedLeftColumn = null;
            this.SelectedRightColumn = null;
            this.SelectedValueComparisonType = default(ValueComparisonType?);
            // Cleared after the column resets because nulling a column in comparison mode runs the
            // recalculation, which puts ExactValue back into this list; clearing earlier would
            // leave that entry behind.
            this.AvailableValueComparisonTypes.Clear();
            this.SelectedAggregationType = default(AggregationType?);
            // In aggregate mode the column resets may already have emptied this list; clearing
            // again covers comparison mode, where the recalculation leaves it untouched.
            this.AvailableAggregationTypes.Clear();
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exceptions unknown")]
        private void EditAggregateColumn()
        {
            // The mode flags are set before the columns because each column assignment below
            // triggers the recalculation, which must take the aggregate branch and then find edit
            // mode on.
            this.InEditMode = true;
            this._editingAggregate = true;

            // Columns are looked up by position in LeftColumns; a stored index at or past the
            // count yields null, e.g. index 4 with 4 left columns, and the warning at the end
            // reports it.
            this.SelectedLeftColumn = this.LeftColumns.Count > this.SelectedAggregateComparisonColumnMapping.LeftColumnIndex
                                        ? this.LeftColumns[this.SelectedAggregateComparisonColumnMapping.LeftColumnIndex]
                                        : null;

            this.SelectedRightColumn = this.RightColumns.Count > this.SelectedAggregateComparisonColumnMapping.RightColumnIndex
                                        ? this.RightColumns[this.SelectedAggregateComparisonColumnMapping.RightColumnIndex]
                                        : null;

            // The selection comes from the view list; looking it up in the manifest list works
            // because both lists hold the same instances in the same order.
            var mappingToCopyIndex = this.Manifest.AggregateComparisonColumnMappings.IndexOf(this.SelectedAggregateComparisonColumnMapping);

            // Assigned after the columns so these stored types overwrite whatever the
            // recalculation picked while the columns were set.
            this.SelectedValueComparisonType = this.Manifest.AggregateComparisonColumnMappings[mappingToCopyIndex].ComparisonType;
            this.SelectedAggregationType = this.Manifest.AggregateComparisonColumnMappings[mappingToCopyIndex].AggregationType;

            XElement comparerData;
            try
            {
                // ComparerData is empty for types stored without settings, which XElement.Parse
                // rejects; the catch turns that, and any other unparsable text, into null so the
                // helpers below fall back to their defaults.
                comparerData = XElement.Parse(this.Manifest.AggregateComparisonColumnMappings[mappingToCopyIndex].ComparerData);
            }
            catch
            {
                comparerData = null;
            }

            // Only the tolerance types read stored data: a missing fixedTolerance gives 0.0 and a
            // missing percentageTolerance gives 5.0. Every other type resets Tolerance to 0.0.
            switch (this.SelectedValueComparisonType)
            {
                case ValueComparisonType.WithinFixedTolerance:
                    this.Tolerance = GetDoubleAttributeValue(comparerData, "fixedTolerance", 0.0);
                    break;
                case ValueComparisonType.WithinPercentageTolerance:
                    this.Tolerance = GetDoubleAttributeValue(comparerData, "percentageTolerance", 5.0);
                    break;
                default:
                    this.Tolerance = 0.0;
                    break;
            }

            // The page switches only after every field is loaded, so it opens already showing the
            // mapping's values.
            this.Page = ComparisonManifestEditorPage.AddAggregateColumn;

            // The page still opens with the missing side empty; the user only gets a toast
            // warning.
            if (this.SelectedLeftColumn == null || this.SelectedRightColumn == null)
            {
                this.ShowToastWarning(Properties.Strings.ComparisonManifestAssetEditorViewModel_EditComparisonColumn_One_or_both_of_the_columns_for_the_selected_mapping_are_no_longer_available__Please_reconfigure_this_mapping_or_remove_it_);
            }
        }

        /// <summary>
        /// Shows a message through WarningText and starts a TimedCall with a delay value of 5000 on
        /// the dispatcher, whose callback sets the text back to null.
        /// </summary>
        protected void ShowToastWarning(string message)
        {
            this.WarningText = message;

            TimedCall.Start(5000, () => { this.WarningText = null; }, this._dispatcher);
        }

        #region WarningText [string]
        private string _warningText;

        /// <summary>
        /// Gets or sets the WarningText
        /// </summary>
        public string WarningText
        {
            get { return this._warningText; }
            set
            {
                // Same-value assignments are ignored, so clearing an already null warning raises
                // no notification.
                if (this._warningText == value)
                {
                    return;
                }

                this._warningText = value;
                this.RaisePropertyChanged("WarningText");
            }
        }
        #endregion

        /// <summary>
        /// Sets the starting page without raising a change notification, unlike the Page setter, so
        /// a binding that has already read Page is not told of this value.
        /// </summary>
        protected void SetDefaultPage(ComparisonManifestEditorPage page)
        {
            this._page = page;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exceptions unknown")]
        private void EditComparisonColumn()
        {
            this.InEditMode = true;
            this._editingAggregate = false;

            // A missing column is again found by position, and the warning at the end reports it.
            this.SelectedLeftColumn = this.LeftColumns.Count > this.SelectedComparisonColumnMapping.LeftColumnIndex
                                        ? this.LeftColumns[this.SelectedComparisonColumnMapping.LeftColumnIndex]
                                        : null;

            this.SelectedRightColumn = this.RightColumns.Count > this.SelectedComparisonColumnMapping.RightColumnIndex
                                        ? this.RightColumns[this.SelectedComparisonColumnMapping.RightColumnIndex]
                                        : null;

            var mappingToCopyIndex = this.Manifest.ComparisonColumnMappings.IndexOf(this.SelectedComparisonColumnMapping);

            this.SelectedValueComparisonType = this.Manifest.ComparisonColumnMappings[mappingToCopyIndex].ComparisonType;

            XElement comparerData;
            try
            {
                comparerData = XElement.Parse(this.Manifest.ComparisonColumnMappings[mappingToCopyIndex].ComparerData);
            }
            catch
            {
                comparerData = null;
            }

            // Each case restores only the fields its type uses: ExactValue and NotEqual reset all
            // options, the tolerance cases set only Tolerance, and StringMatch sets only the three
            // flags. Fields a case does not touch, and all fields for types without a case, keep
            // their previous values.
            switch (this.SelectedValueComparisonType)
            {
                case ValueComparisonType.ExactValue:
                case ValueComparisonType.NotEqual:
                    this.TrimSpaces = false;
                    this.IgnoreCase = false;
                    this.IgnoreLineEndings = false;
                    this.Tolerance = 0.0;
                    break;
                case ValueComparisonType.WithinFixedTolerance:
                    this.Tolerance = GetDoubleAttributeValue(comparerData, "fixedTolerance", 0.0);
                    break;
                case ValueComparisonType.WithinPercentageTolerance:
                    this.Tolerance = GetDoubleAttributeValue(comparerData, "percentageTolerance", 5.0);
                    break;
                case ValueComparisonType.StringMatch:
                    // Each flag defaults to false when its attribute is missing or the stored data
                    // did not parse.
                    this.TrimSpaces = GetBoolAttributeValue(comparerData, "trimSpaces", false);
                    this.IgnoreCase = GetBoolAttributeValue(comparerData, "ignoreCase", false);
                    this.IgnoreLineEndings = GetBoolAttributeValue(comparerData, "ignoreLineEndings", false);
                    break;
            }

            this.Page = ComparisonManifestEditorPage.AddComparisonColumn;

            if (this.SelectedLeftColumn == null || this.SelectedRightColumn == null)
            {
                this.ShowToastWarning(Properties.Strings.ComparisonManifestAssetEditorViewModel_EditComparisonColumn_One_or_both_of_the_columns_for_the_selected_mapping_are_no_longer_available__Please_reconfigure_this_mapping_or_remove_it_);
            }
        }

        /// <summary>
        /// Returns defaultValue for a null element or when the parse helper returns false;
        /// otherwise returns what its callback wrote. Example: no parsable percentageTolerance
        /// attribute with default 5.0 gives 5.0.
        /// </summary>
        private static double GetDoubleAttributeValue(XElement element, string attributeName, double defaultValue)
        {
            if (element == null)
            {
                return defaultValue;
            }

            // The callback handed to the parser assigns this local; if the helper returns false,
            // the default replaces it.
            var value = 0.0;
            if (!element.ParseChildAttribute(attributeName, XAttributeParsers.Double(v => value = v)))
            {
                value = defaultValue;
            }

            return value;
        }

        /// <summary>
        /// Boolean counterpart of GetDoubleAttributeValue, with the same fallback to defaultValue
        /// for a null element or a failed parse.
        /// </summary>
        private static bool GetBoolAttributeValue(XElement element, string attributeName, bool defaultValue)
        {
            if (element == null)
            {
                return defaultValue;
            }

            var value = false;
            if (!element.ParseChildAttribute(attributeName, XAttributeParsers.Boolean(v => value = v)))
            {
                value = defaultValue;
            }

            return value;
        }

        /// <summary>
        /// Preloads the key page from the selected key mapping, including each side's sort
        /// direction. It leaves _editingAggregate as it was, so the column assignments recompute
        /// whichever type list that flag selects.
        /// </summary>
        private void EditKeyColumn()
        {
            this.InEditMode = true;

            this.SelectedLeftColumn = this.LeftColumns.Count > this.SelectedKeyColumnMapping.LeftColumnIndex
                                    ? this.LeftColumns[this.SelectedKeyColumnMapping.LeftColumnIndex]
                                    : null;

            // Direction is taken from the stored key even when its column is missing, so it
            // survives if the user picks a replacement column.
            this.LeftColumnDescending = this.SelectedKeyColumnMapping.LeftKey.IsDescending;

            this.SelectedRightColumn = this.RightColumns.Count > this.SelectedKeyColumnMapping.RightColumnIndex
                                    ? this.RightColumns[this.SelectedKeyColumnMapping.RightColumnIndex]
                                    : null;

            this.RightColumnDescending = this.SelectedKeyColumnMapping.RightKey.IsDescending;

            // As in the other Edit methods, the page switches before the warning is shown.
            this.Page = ComparisonManifestEditorPage.AddKeyColumn;

            if (this.SelectedLeftColumn == null || this.SelectedRightColumn == null)
            {
                this.ShowToastWarning(Properties.Strings.ComparisonManifestAssetEditorViewModel_EditComparisonColumn_One_or_both_of_the_columns_for_the_selected_mapping_are_no_longer_available__Please_reconfigure_this_mapping_or_remove_it_);
            }
        }

        /// <summary>
        /// Prepares an empty aggregate page. The flag is set before the columns are nulled so any
        /// recalculation these assignments trigger empties the aggregation list; a column that is
        /// already null triggers none. Tolerance and the selected types are not reset.
        /// </summary>
        private void ShowAddAggregateColumn()
        {
            this._editingAggregate = true;
            this.InEditMode = false;

            this.SelectedLeftColumn = null;
            this.SelectedRightColumn = null;

            this.Page = ComparisonManifestEditorPage.AddAggregateColumn;
        }

        /// <summary>
        /// Prepares an empty comparison page; clearing the flag first makes the column resets take
        /// the comparison branch, which offers only ExactValue without columns. The string flags
        /// and tolerance restart at false and 0.0.
        /// </summary>
        private void ShowAddComparisonColumn()
        {
            this._editingAggregate = false;
            this.InEditMode = false;

            this.SelectedLeftColumn = null;
            this.SelectedRightColumn = null;

            this.TrimSpaces = false;
            this.IgnoreCase = false;
            this.IgnoreLineEndings = false;
            this.Tolerance = 0.0;

            this.Page = ComparisonManifestEditorPage.AddComparisonColumn;
        }

        /// <summary>
        /// Prepares an empty key page. It does not touch _editingAggregate or the two descending
        /// flags, so those keep their values from earlier pages.
        /// </summary>
        private void ShowAddKeyColumn()
        {
            this.InEditMode = false;
            
            this.SelectedLeftColumn = null;
            this.SelectedRightColumn = null;

            this.TrimSpaces = false;
            this.IgnoreCase = false;
            this.IgnoreLineEndings = false;
            this.Tolerance = 0.0;

            this.Page = ComparisonManifestEditorPage.AddKeyColumn;
        }

        /// <summary>
        /// Removes the selected aggregate mapping from both lists at the position it has in the
        /// view list, then commits.
        /// </summary>
        private void DeleteAggregateColumn()
        {
            // Found in the view list; the same index is removed from the manifest list because the
            // two lists keep the same order.
            var index = this.AggregateComparisonColumnMappings.IndexOf(this.SelectedAggregateComparisonColumnMapping);

            // Cleared before removal, so the Edit and Delete commands' conditions turn false.
            this.SelectedAggregateComparisonColumnMapping = null;

            // -1 means the selection was not found; then nothing is removed and no commit is
            // requested.
            if (index >= 0)
            {
                this.Manifest.AggregateComparisonColumnMappings.RemoveAt(index);
                this.AggregateComparisonColumnMappings.RemoveAt(index);

                this.OnCommitRequired();
            }
        }

        /// <summary>
        /// Same steps as DeleteAggregateColumn, applied to the comparison mapping lists.
        /// </summary>
        private void DeleteComparisonColumn()
        {
            var index = this.ComparisonColumnMappings.IndexOf(this.SelectedComparisonColumnMapping);

            this.SelectedComparisonColumnMapping = null;

            if (index >= 0)
            {
                this.Manifest.ComparisonColumnMappings.RemoveAt(index);
                this.ComparisonColumnMappings.RemoveAt(index);

                this.OnCommitRequired();
            }
        }

        /// <summary>
        /// Same steps as DeleteAggregateColumn, applied to the key mapping lists.
        /// </summary>
        private void DeleteKeyColumn()
        {
            var index = this.KeyColumnMappings.IndexOf(this.SelectedKeyColumnMapping);

            this.SelectedKeyColumnMapping = null;

            if (index >= 0)
            {
                this.Manifest.KeyColumnMappings.RemoveAt(index);
                this.KeyColumnMappings.RemoveAt(index);

                this.OnCommitRequired();
            }
        }

        /// <summary>
        /// Bound lists mirroring the manifest's lists; change them only together with Manifest, at
        /// the same index.
        /// </summary>
        public ObservableCollection<KeyColumnMapping> KeyColumnMappings { get; private set; }

        public ObservableCollection<ComparisonColumnMapping> ComparisonColumnMappings { get; private set; }

        public ObservableCollection<AggregatedComparisonColumnMapping> AggregateComparisonColumnMappings { get; private set; }

        /// <summary>
        /// Columns offered on each side; the Edit methods index into them with a mapping's stored
        /// column index.
        /// </summary>
        public ObservableCollection<GridColumn> LeftColumns { get; private set; }

        public ObservableCollection<GridColumn> RightColumns { get; private set; }

        /// <summary>
        /// Filled by RecalculateAvailableValueComparisonTypes and emptied by ReturnToMainPage.
        /// </summary>
        public ObservableCollection<ValueComparisonType> AvailableValueComparisonTypes { get; private set; }
        
        public ObservableCollection<AggregationType> AvailableAggregationTypes { get; private set; }

        /// <summary>
        /// Changing the selected column, including to null, re-runs the recalculation; assigning
        /// the same instance again does not.
        /// </summary>
        public GridColumn SelectedLeftColumn
        {
            get { return this._selectedLeftColumn; }
            set
            {
                if (ReferenceEquals(this._selectedLeftColumn, value))
                {
                    return;
                }

                this._selectedLeftColumn = value;
                this.RaisePropertyChanged(SelectedLeftColumnPropertyName);

                this.RecalculateAvailableValueComparisonTypes();
            }
        }

        public GridColumn SelectedRightColumn
        {
            get { return this._selectedRightColumn; }
            set
            {
                if (ReferenceEquals(this._selectedRightColumn, value))
                {
                    return;
                }

                this._selectedRightColumn = value;
                this.RaisePropertyChanged(SelectedRightColumnPropertyName);

                this.RecalculateAvailableValueComparisonTypes();
            }
        }

        public bool LeftColumnDescending
        {
            get { return this._leftColumnDescending; }
            set
            {
                if (this._leftColumnDescending == value)
                {
                    return;
                }

                this._leftColumnDescending = value;
                this.RaisePropertyChanged(LeftColumnDescendingPropertyName);
            }
        }

        public bool RightColumnDescending
        {
            get { return this._rightColumnDescending; }
            set
            {
                if (this._rightColumnDescending == value)
                {
                    return;
                }

                this._rightColumnDescending = value;
                this.RaisePropertyChanged(RightColumnDescendingPropertyName);
            }
        }

        /// <summary>
        /// Equality on the nullable enum treats null and a value as different, so moving between
        /// null and Min raises a notification.
        /// </summary>
        public AggregationType? SelectedAggregationType
        {
            get { return this._selectedAggregationType; }
            set
            {
                if (this._selectedAggregationType == value)
                {
                    return;
                }

                this._selectedAggregationType = value;
                this.RaisePropertyChanged(SelectedAggregationTypePropertyName);
            }
        }

        /// <summary>
        /// Also drives CanEnterStringOptions, true only for StringMatch, and CanEnterTolerance,
        /// true only for the two tolerance types; null turns both off.
        /// </summary>
        public ValueComparisonType? SelectedValueComparisonType
        {
            get { return this._selectedValueComparisonType; }
            set
            {
                if (this._selectedValueComparisonType == value)
                {
                    return;
                }

                this._selectedValueComparisonType = value;
                this.RaisePropertyChanged(SelectedValueComparisonTypePropertyName);

                this.CanEnterStringOptions = value == ValueComparisonType.StringMatch;
                this.CanEnterTolerance = value == ValueComparisonType.WithinFixedTolerance || value == ValueComparisonType.WithinPercentageTolerance;
            }
        }

        public bool CanEnterTolerance
        {
            get { return this._canEnterTolerance; }
            set
            {
                if (this._canEnterTolerance == value)
                {
                    return;
                }

                this._canEnterTolerance = value;
                this.RaisePropertyChanged(CanEnterTolerancePropertyName);
            }
        }

        public double Tolerance
        {
            get { return this._tolerance; }
            set
            {
                // double.Epsilon is the smallest positive double, so this test passes only when
                // the difference is exactly zero; any real change raises the notification, and
                // assigning NaN always does.
                if (Math.Abs(this._tolerance - value) < double.Epsilon)
                {
                    return;
                }

                this._tolerance = value;
                this.RaisePropertyChanged(TolerancePropertyName);
            }
        }

        public bool CanEnterStringOptions
        {
            get { return this._canEnterStringOptions; }
            set
            {
                if (this._canEnterStringOptions == value)
                {
                    return;
                }

                this._canEnterStringOptions = value;
                this.RaisePropertyChanged(CanEnterStringOptionsPropertyName);
            }
        }

        public bool IgnoreCase
        {
            get { return this._ignoreCase; }
            set
            {
                if (this._ignoreCase == value)
                {
                    return;
                }

                this._ignoreCase = value;
                this.RaisePropertyChanged(IgnoreCasePropertyName);
            }
        }

        public bool TrimSpaces
        {
            get { return this._trimSpaces; }
            set
            {
                if (this._trimSpaces == value)
                {
                    return;
                }

                this._trimSpaces = value;
                this.RaisePropertyChanged(TrimSpacesPropertyName);
            }
        }

        public bool IgnoreLineEndings
        {
            get { return this._ignoreLineEndings; }
            set
            {
                if (this._ignoreLineEndings == value)
                {
                    return;
                }

                this._ignoreLineEndings = value;
                this.RaisePropertyChanged(IgnoreLineEndingsPropertyName);
            }
        }

        /// <summary>
        /// Compared by reference, so a different instance, such as the new entry after an edit,
        /// counts as a change.
        /// </summary>
        public KeyColumnMapping SelectedKeyColumnMapping
        {
            get { return this._selectedKeyColumnMapping; }
            set
            {
                if (ReferenceEquals(this._selectedKeyColumnMapping, value))
                {
                    return;
                }

                this._selectedKeyColumnMapping = value;
                this.RaisePropertyChanged(SelectedKeyColumnMappingPropertyName);
            }
        }

        public ComparisonColumnMapping SelectedComparisonColumnMapping
        {
            get { return this._selectedComparisonColumnMapping; }
            set
            {
                if (ReferenceEquals(this._selectedComparisonColumnMapping, value))
                {
                    return;
                }

                this._selectedComparisonColumnMapping = value;
                this.RaisePropertyChanged(SelectedComparisonColumnMappingPropertyName);
            }
        }

        public AggregatedComparisonColumnMapping SelectedAggregateComparisonColumnMapping
        {
            get { return this._selectedAggregateComparisonColumnMapping; }
            set
            {
                if (ReferenceEquals(this._selectedAggregateComparisonColumnMapping, value))
                {
                    return;
                }

                this._selectedAggregateComparisonColumnMapping = value;
                this.RaisePropertyChanged(SelectedAggregateComparisonColumnMappingPropertyName);
            }
        }

        /// <summary>
        /// After notifying, calls the OnBusyChanged hook so derived classes can react to the new
        /// value.
        /// </summary>
        public bool IsBusy
        {
            get { return this._isBusy; }
            set
            {
                if (this._isBusy == value)
                {
                    return;
                }

                this._isBusy = value;
                this.RaisePropertyChanged(IsBusyPropertyName);
                this.OnBusyChanged();
            }
        }

        /// <summary>
        /// Empty by default; runs after the IsBusy notification has been raised.
        /// </summary>
        protected virtual void OnBusyChanged()
        {
        }

        /// <summary>
        /// Which page is shown; set by the Show, Edit and Add methods and by ReturnToMainPage.
        /// </summary>
        public ComparisonManifestEditorPage Page
        {
            get
            {
                return this._page;
            }
            set
            {
                if (this._page == value)
                {
                    return;
                }

                this._page = value;
                this.RaisePropertyChanged(PagePropertyName);
            }
        }

        /// <summary>
        /// Called once after each successful add, replace or delete, and not when a delete finds
        /// nothing to remove.
        /// </summary>
        protected abstract void OnCommitRequired();

        public RelayCommand ShowAddKeyColumnCommand { get; private set; }

        public RelayCommand ShowAddComparisonColumnCommand { get; private set; }

        public RelayCommand ShowAddAggregateColumnCommand { get; private set; }

        public RelayCommand AddKeyColumnCommand { get; private set; }

        public RelayCommand ReturnToMainPageCommand { get; private set; }

        public RelayCommand AddComparisonColumnCommand { get; private set; }

        public RelayCommand AddAggregateColumnCommand { get; private set; }

        public RelayCommand EditKeyColumnCommand { get; private set; }

        public RelayCommand EditComparisonColumnCommand { get; private set; }

        public RelayCommand EditAggregateColumnCommand { get; private set; }

        public RelayCommand DeleteKeyColumnCommand { get; private set; }

        public RelayCommand DeleteComparisonColumnCommand { get; private set; }

        public RelayCommand DeleteAggregateColumnCommand { get; private set; }

        /// <summary>
        /// Private, so its change is announced as EditModeText, the public text derived from it.
        /// </summary>
        private bool InEditMode
        {
            get { return this._inEditMode; }
            set
            {

                if (this._inEditMode != value)
                {
                    this._inEditMode = value;
                    this.RaisePropertyChanged("EditModeText");
                }


            }
        }

        /// <summary>
        /// Shows "Edit" after an Edit command and "Add" after a Show command.
        /// </summary>
        public string EditModeText => this.InEditMode ? "Edit" : "Add";

        /// <summary>
        /// Rebuilds the offered aggregation and value comparison types from the selected columns,
        /// keeping each previous choice when it is still offered and otherwise taking the first
        /// entry. In aggregate mode the value comparison types are those offered for double
        /// whatever the column types; in comparison mode they come from the type both columns map
        /// to.
        /// </summary>
        private void RecalculateAvailableValueComparisonTypes()
        {
            // Captured first because the resets below change both selections before the old values
            // are checked.
            var oldValueComparisonType = this.SelectedValueComparisonType;
            var oldAggregationType = this.SelectedAggregationType;

            Type comparisonType;
            if (this._editingAggregate)
            {
                comparisonType = typeof(double);

                // Emptied on every aggregate-mode run; each early return below leaves it empty and
                // leaves the value comparison list and both selections unchanged.
                this.AvailableAggregationTypes.Clear();

                if (this.SelectedLeftColumn == null || this.SelectedRightColumn == null)
                {
                    return;
                }

                // Type.GetType with throwOnError false returns null for an unknown name instead of
                // throwing.
                Type leftType = Type.GetType(this.SelectedLeftColumn.TypeName, false);
                Type rightType = Type.GetType(this.SelectedRightColumn.TypeName, false);

                if (leftType == null || rightType == null)
                {
                    return;
                }

                // Both column types must map to one shared comparison type that AggregatorFactory
                // can handle; otherwise no aggregation type is offered.
                Type t = TypeCompatibilityMap.GetComparisonType(leftType, rightType);

                if (t == null || !AggregatorFactory.CanHandleType(t))
                {
                    return;
                }

                this.AvailableAggregationTypes.Add(AggregationType.Min);
                this.AvailableAggregationTypes.Add(AggregationType.Max);
                this.AvailableAggregationTypes.Add(AggregationType.Sum);
                this.AvailableAggregationTypes.Add(AggregationType.Average);
                this.AvailableAggregationTypes.Add(AggregationType.Count);
                this.AvailableAggregationTypes.Add(AggregationType.CountDistinct);

                // Nulling first means the next non-null assignment is always a change, so a
                // notification follows even when the old choice is restored. Example: an old Count
                // is offered and comes back; an old null becomes Min, the first entry.
                this.SelectedAggregationType = default(AggregationType?);
                this.SelectedAggregationType = oldAggregationType.HasValue && this.AvailableAggregationTypes.Contains(oldAggregationType.Value)
                                               ? oldAggregationType
                                               : this.AvailableAggregationTypes.FirstOrDefault();
            }
            else
            {
                // In comparison mode each early return below leaves ExactValue as the only offered
                // type and keeps the current selection as it was.
                this.AvailableValueComparisonTypes.Clear();

                if (this.SelectedLeftColumn == null || this.SelectedRightColumn == null)
                {
                    this.AvailableValueComparisonTypes.Add(ValueComparisonType.ExactValue);
                    return;
                }

                Type leftType = Type.GetType(this.SelectedLeftColumn.TypeName, false);
                Type rightType = Type.GetType(this.SelectedRightColumn.TypeName, false);

                if (leftType == null || rightType == null)
                {
                    this.AvailableValueComparisonTypes.Add(ValueComparisonType.ExactValue);
                    return;
                }

                // A null result means the two column types have no shared comparison type.
                comparisonType = TypeCompatibilityMap.GetComparisonType(leftType, rightType);

                if (comparisonType == null)
                {
                    this.AvailableValueComparisonTypes.Add(ValueComparisonType.ExactValue);
                    return;
                }
            }

            // Reached in aggregate mode with double or in comparison mode with the shared type.
            // Nulling before clearing keeps the selection from naming a removed entry and forces a
            // notification on the final assignment.
            this.SelectedValueComparisonType = default(ValueComparisonType?);
            this.AvailableValueComparisonTypes.Clear();

            ValueComparerFactory
                .GetValueComparisonTypes(comparisonType)
                .Each(this.AvailableValueComparisonTypes.Add);

            // FirstOrDefault on an empty list gives the enum's default value, not null, so the
            // selection holds a value even when the factory offers no types.
            this.SelectedValueComparisonType = oldValueComparisonType.HasValue && this.AvailableValueComparisonTypes.Contains(oldValueComparisonType.Value)
                                                ? oldValueComparisonType
                                                : this.AvailableValueComparisonTypes.FirstOrDefault();
        }

        /// <summary>
        /// Validates the page, builds a new aggregate mapping and either appends it or, in edit
        /// mode, replaces the selected one in both lists, then commits and returns to the main
        /// page. Checks run in a fixed order and only the first failure is reported, leaving the
        /// page open.
        /// </summary>
        private void AddAggregateColumn()
        {
            if (this.SelectedLeftColumn == null)
            {
                this.DialogProvider.ShowError("No left column selected", "No left column is selected");
                return;
            }

            if (this.SelectedRightColumn == null)
            {
                this.DialogProvider.ShowError("No right column selected", "No right column is selected");
                return;
            }

            if (this.SelectedAggregationType == null)
            {
                this.DialogProvider.ShowError("No aggregation type selected", "No aggregation type is selected");
                return;
            }

            if (this.SelectedValueComparisonType == null)
            {
                this.DialogProvider.ShowError("No comparison type selected", "No comparison type is selected");
                return;
            }

            // Only the tolerance types store settings, as one ComparerData element with a single
            // attribute; other types store an empty string, which EditAggregateColumn reads back
            // as defaults.
            XElement comparerData;
            switch (this.SelectedValueComparisonType)
            {
                case ValueComparisonType.WithinFixedTolerance:
                    comparerData = new XElement("ComparerData", this.Tolerance.ToXAttribute("fixedTolerance"));
                    break;
                case ValueComparisonType.WithinPercentageTolerance:
                    comparerData = new XElement("ComparerData", this.Tolerance.ToXAttribute("percentageTolerance"));
                    break;
                default:
                    comparerData = null;
                    break;
            }

            // The columns' own Index values are stored, while the Edit methods read columns back
            // by position in LeftColumns and RightColumns, so the round trip assumes a column's
            // Index equals its position.
            var newEntry = new AggregatedComparisonColumnMapping(
                    this.SelectedLeftColumn.Index,
                    this.SelectedRightColumn.Index,
                    this.SelectedValueComparisonType.Value,
                    comparerData?.ToString(SaveOptions.DisableFormatting) ?? string.Empty,
                    this.SelectedAggregationType.Value,
                    this.SelectedLeftColumn.ColumnName,
                    this.SelectedRightColumn.ColumnName);

            // In edit mode the entry is replaced at the selected mapping's position in Manifest,
            // and the same position is used in the view list. The selection then moves to the new
            // instance.
            if (this.InEditMode)
            {
                // Requires the selected mapping to still be in the manifest's list, since its
                // index there is reused in the view list.
                var index = this.Manifest.AggregateComparisonColumnMappings.IndexOf(this.SelectedAggregateComparisonColumnMapping);

                this.Manifest.AggregateComparisonColumnMappings[index] = newEntry;
                this.AggregateComparisonColumnMappings[index] = newEntry;
                this.SelectedAggregateComparisonColumnMapping = newEntry;
            }
            else
            {
                this.Manifest.AggregateComparisonColumnMappings.Add(newEntry);
                this.AggregateComparisonColumnMappings.Add(newEntry);
            }

            // Page is set directly instead of through ReturnToMainPage, so the column and type
            // selections stay as they were.
            this.OnCommitRequired();

            this.Page = ComparisonManifestEditorPage.MainEdit;
        }

        /// <summary>
        /// Same flow as AddAggregateColumn without an aggregation type; StringMatch additionally
        /// stores its three flags.
        /// </summary>
        private void AddComparisonColumn()
        {
            if (this.SelectedLeftColumn == null)
            {
                this.DialogProvider.ShowError("No left column selected", "No left column is selected");
                return;
            }

            if (this.SelectedRightColumn == null)
            {
                this.DialogProvider.ShowError("No right column selected", "No right column is selected");
                return;
            }

            if (this.SelectedValueComparisonType == null)
            {
                this.DialogProvider.ShowError("No comparison type selected", "No comparison type is selected");
                return;
            }

            XElement comparerData;
            switch (this.SelectedValueComparisonType)
            {
                case ValueComparisonType.WithinFixedTolerance:
                    comparerData = new XElement("ComparerData", this.Tolerance.ToXAttribute("fixedTolerance"));
                    break;
                case ValueComparisonType.WithinPercentageTolerance:
                    comparerData = new XElement("ComparerData", this.Tolerance.ToXAttribute("percentageTolerance"));
                    break;
                case ValueComparisonType.StringMatch:
                    // The three attribute names match those EditComparisonColumn reads back with
                    // GetBoolAttributeValue.
                    comparerData = new XElement(
                        "ComparerData",
                        this.TrimSpaces.ToXAttribute("trimSpaces"),
                        this.IgnoreCase.ToXAttribute("ignoreCase"),
                        this.IgnoreLineEndings.ToXAttribute("ignoreLineEndings"));
                    break;
                default:
                    comparerData = null;
                    break;
            }

            // ExactValue, NotEqual and any type without a case above store an empty string,
            // written unformatted like the other data.
            var newEntry = new ComparisonColumnMapping(
                    this.SelectedLeftColumn.Index,
                    this.SelectedRightColumn.Index,
                    this.SelectedValueComparisonType.Value,
                    comparerData?.ToString(SaveOptions.DisableFormatting) ?? string.Empty,
                    this.SelectedLeftColumn.ColumnName,
                    this.SelectedRightColumn.ColumnName);

            // Replacement uses the selection's position in the manifest list and the same position
            // in the view list, then moves the selection to the new instance.
            if (this.InEditMode)
            {
                var index = this.Manifest.ComparisonColumnMappings.IndexOf(this.SelectedComparisonColumnMapping);

                this.Manifest.ComparisonColumnMappings[index] = newEntry;
                this.ComparisonColumnMappings[index] = newEntry;
                this.SelectedComparisonColumnMapping = newEntry;
            }
            else
            {
                this.Manifest.ComparisonColumnMappings.Add(newEntry);
                this.ComparisonColumnMappings.Add(newEntry);
            }

            this.OnCommitRequired();

            this.Page = ComparisonManifestEditorPage.MainEdit;
        }

        /// <summary>
        /// Key mappings need only the two columns; no comparison type is checked or stored.
        /// </summary>
        private void AddKeyColumn()
        {
            if (this.SelectedLeftColumn == null)
            {
                this.DialogProvider.ShowError("No left column selected", "No left column is selected");
                return;
            }

            if (this.SelectedRightColumn == null)
            {
                this.DialogProvider.ShowError("No right column selected", "No right column is selected");
                return;
            }

            // Each side becomes a GridSortKey of the column's Index, its descending flag and its
            // name; EditKeyColumn reads the direction back from LeftKey and RightKey.
            var newEntry = new KeyColumnMapping(
                    new GridSortKey(this.SelectedLeftColumn.Index, this.LeftColumnDescending, this.SelectedLeftColumn.ColumnName),
                    new GridSortKey(this.SelectedRightColumn.Index, this.RightColumnDescending, this.SelectedRightColumn.ColumnName));

            // Same in-place replacement as the other Add methods, requiring the selection to still
            // be in the manifest list; otherwise the entry is appended to both lists.
            if (this.InEditMode)
            {
                var index = this.Manifest.KeyColumnMappings.IndexOf(this.SelectedKeyColumnMapping);

                this.Manifest.KeyColumnMappings[index] = newEntry;
                this.KeyColumnMappings[index] = newEntry;
                this.SelectedKeyColumnMapping = newEntry;
            }
            else
            {
                this.Manifest.KeyColumnMappings.Add(newEntry);
                this.KeyColumnMappings.Add(newEntry);
            }

            this.OnCommitRequired();

            this.Page = ComparisonManifestEditorPage.MainEdit;
        }
    }
}
