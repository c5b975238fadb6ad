/*
 * Edits a validation manifest asset. The user picks a test element that supplies grid columns,
 * builds a list of column validation rules from a column, a comparison type, a value, an optional
 * tolerance and an optional aggregation, and CommitValidationManifest writes that list back into
 * the asset's manifest. The constructor restores the saved grid provider before the saved rules,
 * because saved rules are matched to the loaded GridColumns by column index. Between OnLoaded and
 * OnUnloaded, the view model listens to its own PropertyChanged. Each selection change rebuilds
 * the dependent lists, display flags and command states, and changes to the provider or the rule
 * list invoke the commit-required callback.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.LegiTest.DataComparison.Helper;
using GarbeNix.LegiTest.DataComparison.Validation;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    public class ValidationManifestAssetEditorViewModel : MessengerViewModel
    {
        /// <summary>
        /// These names are raised by the setters and matched in the OnPropertyChanged switch, so a
        /// renamed property needs its constant changed too or its follow-up updates stop running.
        /// </summary>
        private const string GridProviderElementPropertyName = "GridProviderElement";
        private const string SelectedGridPathPropertyName = "SelectedGridPath";
        private const string SelectedGridColumnPropertyName = "SelectedGridColumn";
        private const string SelectedComparisonTypePropertyName = "SelectedComparisonType";
        private const string TextComparisonValuePropertyName = "TextComparisonValue";
        private const string DateTimeComparisonValuePropertyName = "DateTimeComparisonValue";
        private const string BoolComparisonValuePropertyName = "BoolComparisonValue";
        private const string TextToleranceValuePropertyName = "TextToleranceValue";
        private const string DateTimeToleranceValuePropertyName = "DateTimeToleranceValue";
        private const string DateTimeToleranceIntervalPropertyName = "DateTimeToleranceInterval";
        private const string AddValidationColumnMessagePropertyName = "AddValidationColumnMessage";
        private const string RequiresStringOptionsPropertyName = "RequiresStringOptions";
        private const string IgnoreCasePropertyName = "IgnoreCase";
        private const string IgnoreLineEndingsPropertyName = "IgnoreLineEndings";
        private const string TrimSpacesPropertyName = "TrimSpaces";
        private const string SelectedValidationColumnPropertyName = "SelectedValidationColumn";
        private const string IsInAddValidationColumnModePropertyName = "IsInAddValidationColumnMode";
        private const string SelectedAggregationTypePropertyName = "SelectedAggregationType";
        private const string IsAggregatePropertyName = "IsAggregate";
        private const string IsToleranceComparisonPropertyName = "IsToleranceComparison";
        private const string IsBoolComparisonPropertyName = "IsBoolComparison";
        private const string IsDateTimeComparisonPropertyName = "IsDateTimeComparison";
        private const string IsTextComparisonPropertyName = "IsTextComparison";
        private readonly ValidationManifestAsset _asset;
        private readonly ITestSuite _suite;
        private readonly IAssetPickerProvider _assetPickerProvider;
        /// <summary>
        /// The constructor accepts null here. OnPropertyChanged and RaiseCommitRequired call it
        /// through the null-conditional operator, while the EmptySetRequired setter calls it
        /// through Raise.
        /// </summary>
        private readonly Action _raiseCommitRequired;
        /// <summary>
        /// LoadExistingGridProvider assigns this field directly, so restoring the saved provider
        /// raises no change notification and no commit callback.
        /// </summary>
        private ITestElement _gridProviderElement;
        private GridColumn _selectedGridColumn;
        private bool _isDateTimeComparison;
        private bool _isToleranceComparison;
        private EnumItemWrapper _selectedComparisonType;
        private bool _isBoolComparison;
        private bool _isTextComparison;
        private string _textComparisonValue;
        private DateTime _dateTimeComparisonValue;
        private bool _boolComparisonValue;
        private string _textToleranceValue;
        private int _dateTimeToleranceValue;
        private DateTimeSectionType _dateTimeToleranceInterval;
        private string _addValidationColumnMessage;
        private bool _requiresStringOptions;
        private bool _ignoreCase;
        private bool _ignoreLineEndings;
        private bool _trimSpaces;
        private ValidationColumnItemWrapper _selectedValidationColumn;
        private bool _isInAddValidationColumnMode;
        /// <summary>
        /// A lazily built cache of wrappers for every AggregationType value, filled on the first
        /// call to GetAggregationTypes and reused after that.
        /// </summary>
        private List<EnumItemWrapper> _aggregationTypes;
        private EnumItemWrapper _selectedAggregationType;
        private bool _isAggregate;
        private const string CanSelectGridProviderPropertyName = "CanSelectGridProvider";
        private bool _emptySetRequired;
        /// <summary>
        /// Starts as true, and only its own setter changes it in this class.
        /// </summary>
        private bool _canSelectGridProvider = true;
        /// <summary>
        /// Only asset and assetPickerProvider are checked for null. The backing fields are
        /// initialised directly, not through the properties, so no notifications fire during
        /// construction; the handler is not attached until OnLoaded in any case.
        /// </summary>
        public ValidationManifestAssetEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ValidationManifestAsset asset, IAssetPickerProvider assetPickerProvider, Action raiseCommitRequired) : base(token, dispatcher, dialogProvider)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }
            if (assetPickerProvider == null)
            {
                throw new ArgumentNullException("assetPickerProvider");
            }
            GridColumns = new System.Collections.ObjectModel.ObservableCollection<GridColumn>();
            ComparisonTypes = new System.Collections.ObjectModel.ObservableCollection<EnumItemWrapper>();
            AggregationTypes = new System.Collections.ObjectModel.ObservableCollection<EnumItemWrapper>();
            ValidationColumns = new System.Collections.ObjectModel.ObservableCollection<ValidationColumnItemWrapper>();
            _asset = asset;
            _suite = asset.EffectiveOwningSuite();
            _assetPickerProvider = assetPickerProvider;
            _raiseCommitRequired = raiseCommitRequired;
            _selectedGridColumn = null;
            _selectedComparisonType = null;
            _isAggregate = false;
            _selectedAggregationType = null;
            _textComparisonValue = String.Empty;
            _boolComparisonValue = false;
            _textToleranceValue = String.Empty;
            // Matches the defaults in SetDefaultValidationColumnSelections, so a fresh editor and
            // a reset editor start from the same values: now in UTC, a one-minute tolerance and
            // all string options off.
            _dateTimeComparisonValue = DateTime.UtcNow;
            _dateTimeToleranceInterval = DateTimeSectionType.Minute;
            _dateTimeToleranceValue = 1;
            _ignoreCase = false;
            _ignoreLineEndings = false;
            _trimSpaces = false;
            _isInAddValidationColumnMode = false;
            _addValidationColumnMessage = string.Empty;

            // The CanExecute predicates below are only re-queried when OnPropertyChanged calls
            // RaiseCanExecuteChanged after the properties they read have changed.
            OnLoadedCommand = new RelayCommand(OnLoaded);
            SelectGridProviderElementCommand = new RelayCommand(SelectGridProviderElement);
            // Disabled while the editor is already in add mode; the add mode flag is cleared by
            // Cancel, by a successful add, and by setting EmptySetRequired.
            EnterAddValidationColumnModeCommand = new RelayCommand(() => IsInAddValidationColumnMode = true, () => !IsInAddValidationColumnMode);
            AddNewValidationColumnCommand = new RelayCommand(AddNewValidationColumn, CanAddNewValidationColumn);
            // Cancel reuses the full reset, so it clears every pending selection and also leaves
            // add mode.
            CancelNewValidationColumnCommand = new RelayCommand(SetDefaultValidationColumnSelections, () => IsInAddValidationColumnMode);
            RemoveValidationColumnCommand = new RelayCommand(RemoveValidationColumn, () => SelectedValidationColumn != null);
            OnUnloadedCommand = new RelayCommand(OnUnloaded);

            // This must stay ahead of LoadExistingManifestConfiguration, since that method can
            // only match saved rules against columns that are already in GridColumns.
            LoadExistingGridProvider();
            LoadExistingManifestConfiguration();
        }
        public ITestElement GridProviderElement
        {
            get { return _gridProviderElement; }
            set
            {
                if (_gridProviderElement == value)
                {
                    return;
                }

                _gridProviderElement = value;
                RaisePropertyChanged(GridProviderElementPropertyName);
            }
        }
        /// <summary>
        /// A derived value with no field behind it; OnPropertyChanged raises its notification
        /// whenever GridProviderElement changes.
        /// </summary>
        public string SelectedGridPath
        {
            get
            {
                if (GridProviderElement != null)
                {
                    return GridProviderElement.GetDescriptivePath();
                }

                return String.Empty;
            }
        }
        /// <summary>
        /// LoadGridColumns clears and refills this list in place, so bindings keep the same
        /// collection instance.
        /// </summary>
        public System.Collections.ObjectModel.ObservableCollection<GridColumn> GridColumns
        {
            get;
        }
        public GridColumn SelectedGridColumn
        {
            get { return _selectedGridColumn; }
            set
            {
                if (_selectedGridColumn == value)
                {
                    return;
                }

                _selectedGridColumn = value;
                RaisePropertyChanged(SelectedGridColumnPropertyName);
            }
        }
        public System.Collections.ObjectModel.ObservableCollection<EnumItemWrapper> ComparisonTypes
        {
            get;
        }
        public EnumItemWrapper SelectedComparisonType
        {
            get { return _selectedComparisonType; }
            set
            {
                if (_selectedComparisonType == value)
                {
                    return;
                }

                _selectedComparisonType = value;
                RaisePropertyChanged(SelectedComparisonTypePropertyName);
            }
        }
        /// <summary>
        /// Read only by AddNewValidationColumn, which then builds an aggregated rule and requires
        /// SelectedAggregationType.
        /// </summary>
        public bool IsAggregate
        {
            get { return _isAggregate; }
            set
            {
                if (_isAggregate == value)
                {
                    return;
                }

                _isAggregate = value;
                RaisePropertyChanged(IsAggregatePropertyName);
            }
        }
        public System.Collections.ObjectModel.ObservableCollection<EnumItemWrapper> AggregationTypes
        {
            get;
        }
        public EnumItemWrapper SelectedAggregationType
        {
            get { return _selectedAggregationType; }
            set
            {
                if (_selectedAggregationType == value)
                {
                    return;
                }

                _selectedAggregationType = value;
                RaisePropertyChanged(SelectedAggregationTypePropertyName);
            }
        }
        public string TextComparisonValue
        {
            get { return _textComparisonValue; }
            set
            {
                if (_textComparisonValue == value)
                {
                    return;
                }

                _textComparisonValue = value;
                RaisePropertyChanged(TextComparisonValuePropertyName);
            }
        }
        /// <summary>
        /// Set by SetComparisonValueVisibilityTriggers, together with the DateTime and bool flags,
        /// from the selected column's type.
        /// </summary>
        public bool IsTextComparison
        {
            get { return _isTextComparison; }
            set
            {
                if (_isTextComparison == value)
                {
                    return;
                }

                _isTextComparison = value;
                RaisePropertyChanged(IsTextComparisonPropertyName);
            }
        }
        public DateTime DateTimeComparisonValue
        {
            get { return _dateTimeComparisonValue; }
            set
            {
                if (_dateTimeComparisonValue == value)
                {
                    return;
                }

                _dateTimeComparisonValue = value;
                RaisePropertyChanged(DateTimeComparisonValuePropertyName);
            }
        }
        public bool IsDateTimeComparison
        {
            get { return _isDateTimeComparison; }
            set
            {
                if (_isDateTimeComparison == value)
                {
                    return;
                }

                _isDateTimeComparison = value;
                RaisePropertyChanged(IsDateTimeComparisonPropertyName);
            }
        }
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", Justification = "This property is specific to bool values and will never be used for anything else")]
        public bool BoolComparisonValue
        {
            get { return _boolComparisonValue; }
            set
            {
                if (_boolComparisonValue == value)
                {
                    return;
                }

                _boolComparisonValue = value;
                RaisePropertyChanged(BoolComparisonValuePropertyName);
            }
        }
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", Justification = "This property is specific to bool values and will never be used for anything else")]
        public bool IsBoolComparison
        {
            get { return _isBoolComparison; }
            set
            {
                if (_isBoolComparison == value)
                {
                    return;
                }

                _isBoolComparison = value;
                RaisePropertyChanged(IsBoolComparisonPropertyName);
            }
        }
        public string TextToleranceValue
        {
            get { return _textToleranceValue; }
            set
            {
                if (_textToleranceValue == value)
                {
                    return;
                }

                _textToleranceValue = value;
                RaisePropertyChanged(TextToleranceValuePropertyName);
            }
        }
        public bool IsToleranceComparison
        {
            get { return _isToleranceComparison; }
            set
            {
                if (_isToleranceComparison == value)
                {
                    return;
                }

                _isToleranceComparison = value;
                RaisePropertyChanged(IsToleranceComparisonPropertyName);
            }
        }
        public int DateTimeToleranceValue
        {
            get { return _dateTimeToleranceValue; }
            set
            {
                if (_dateTimeToleranceValue == value)
                {
                    return;
                }

                _dateTimeToleranceValue = value;
                RaisePropertyChanged(DateTimeToleranceValuePropertyName);
            }
        }
        public DateTimeSectionType DateTimeToleranceInterval
        {
            get { return _dateTimeToleranceInterval; }
            set
            {
                if (_dateTimeToleranceInterval == value)
                {
                    return;
                }

                _dateTimeToleranceInterval = value;
                RaisePropertyChanged(DateTimeToleranceIntervalPropertyName);
            }
        }
        public string AddValidationColumnMessage
        {
            get { return _addValidationColumnMessage; }
            set
            {
                if (_addValidationColumnMessage == value)
                {
                    return;
                }

                _addValidationColumnMessage = value;
                RaisePropertyChanged(AddValidationColumnMessagePropertyName);
            }
        }
        /// <summary>
        /// True only for a string column compared with ExactValue, and only then do the trim, case
        /// and line-ending options apply.
        /// </summary>
        public bool RequiresStringOptions
        {
            get { return _requiresStringOptions; }
            set
            {
                if (_requiresStringOptions == value)
                {
                    return;
                }

                _requiresStringOptions = value;
                RaisePropertyChanged(RequiresStringOptionsPropertyName);
            }
        }
        public bool IgnoreCase
        {
            get { return _ignoreCase; }
            set
            {
                if (_ignoreCase == value)
                {
                    return;
                }

                _ignoreCase = value;
                RaisePropertyChanged(IgnoreCasePropertyName);
            }
        }
        public bool IgnoreLineEndings
        {
            get { return _ignoreLineEndings; }
            set
            {
                if (_ignoreLineEndings == value)
                {
                    return;
                }

                _ignoreLineEndings = value;
                RaisePropertyChanged(IgnoreLineEndingsPropertyName);
            }
        }
        public bool TrimSpaces
        {
            get { return _trimSpaces; }
            set
            {
                if (_trimSpaces == value)
                {
                    return;
                }

                _trimSpaces = value;
                RaisePropertyChanged(TrimSpacesPropertyName);
            }
        }
        public System.Collections.ObjectModel.ObservableCollection<ValidationColumnItemWrapper> ValidationColumns
        {
            get;
        }
        public ValidationColumnItemWrapper SelectedValidationColumn
        {
            get { return _selectedValidationColumn; }
            set
            {
                if (_selectedValidationColumn == value)
                {
                    return;
                }

                _selectedValidationColumn = value;
                RaisePropertyChanged(SelectedValidationColumnPropertyName);
            }
        }
        public bool IsInAddValidationColumnMode
        {
            get { return _isInAddValidationColumnMode; }
            set
            {
                if (_isInAddValidationColumnMode == value)
                {
                    return;
                }

                _isInAddValidationColumnMode = value;
                RaisePropertyChanged(IsInAddValidationColumnModePropertyName);
            }
        }
        public bool CanSelectGridProvider
        {
            get { return _canSelectGridProvider; }
            set
            {
                if (_canSelectGridProvider == value)
                {
                    return;
                }

                _canSelectGridProvider = value;
                RaisePropertyChanged(CanSelectGridProviderPropertyName);
            }
        }
        /// <summary>
        /// Setting this leaves add mode, notifies the derived CanConfigureColumnValidations, and
        /// raises the commit callback. LoadExistingManifestConfiguration writes the field directly,
        /// so loading a saved value does none of these.
        /// </summary>
        public bool EmptySetRequired
        {
            get { return _emptySetRequired; }
            set
            {
                if (_emptySetRequired == value)
                {
                    return;
                }
                _emptySetRequired = value;
                IsInAddValidationColumnMode = false;
                RaisePropertyChanged("EmptySetRequired");
                RaisePropertyChanged("CanConfigureColumnValidations");
                _raiseCommitRequired.Raise();
            }
        }
        /// <summary>
        /// Always the inverse of EmptySetRequired, and the EmptySetRequired setter raises this
        /// notification.
        /// </summary>
        public bool CanConfigureColumnValidations
        {
            get
            {
                return !_emptySetRequired;
            }
        }
        public RelayCommand OnLoadedCommand
        {
            get;
            private set;
        }
        public RelayCommand SelectGridProviderElementCommand
        {
            get;
            private set;
        }
        public RelayCommand EnterAddValidationColumnModeCommand
        {
            get;
        }
        public RelayCommand AddNewValidationColumnCommand
        {
            get;
        }
        public RelayCommand CancelNewValidationColumnCommand
        {
            get;
        }
        public RelayCommand RemoveValidationColumnCommand
        {
            get;
        }
        public RelayCommand OnUnloadedCommand
        {
            get;
            private set;
        }
        /// <summary>
        /// Each call adds one more subscription, so calls must alternate with OnUnloaded to keep a
        /// single handler attached. Changes made before this point, including those made during
        /// construction, are not routed through OnPropertyChanged.
        /// </summary>
        private void OnLoaded()
        {
            PropertyChanged += OnPropertyChanged;

            ValidationColumns.CollectionChanged += RaiseCommitRequired;
        }
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                // The provider change also refreshes the derived path text and signals that the
                // asset needs a commit.
                case GridProviderElementPropertyName:
                    RaisePropertyChanged(SelectedGridPathPropertyName);
                    _raiseCommitRequired?.Invoke();
                    break;
                // SetComparisonTypes selects the first available comparison type, and that
                // selection re-enters this handler under SelectedComparisonType, which is where
                // the value and tolerance flags get recalculated.
                case SelectedGridColumnPropertyName:
                    SetComparisonTypes();
                    SetAggregationTypes();
                    SetRequiresStringOptions();
                    AddNewValidationColumnCommand.RaiseCanExecuteChanged();
                    break;
                // The flags must be recalculated before the add command is re-queried, because
                // CanAddNewValidationColumn reads IsTextComparison, IsBoolComparison,
                // IsDateTimeComparison and IsToleranceComparison.
                case SelectedComparisonTypePropertyName:
                    SetComparisonValueVisibilityTriggers();
                    SetRequiresStringOptions();
                    AddNewValidationColumnCommand.RaiseCanExecuteChanged();
                    break;
                // These are the inputs that CanAddNewValidationColumn checks, so each edit
                // re-evaluates whether Add is enabled.
                case TextComparisonValuePropertyName:
                case BoolComparisonValuePropertyName:
                case DateTimeComparisonValuePropertyName:
                case TextToleranceValuePropertyName:
                case DateTimeToleranceValuePropertyName:
                    AddNewValidationColumnCommand.RaiseCanExecuteChanged();
                    break;
                case IsInAddValidationColumnModePropertyName:
                    EnterAddValidationColumnModeCommand.RaiseCanExecuteChanged();
                    CancelNewValidationColumnCommand.RaiseCanExecuteChanged();
                    break;
                case SelectedValidationColumnPropertyName:
                    RemoveValidationColumnCommand.RaiseCanExecuteChanged();
                    break;
            }
        }
        private void RaiseCommitRequired(object sender, NotifyCollectionChangedEventArgs e)
        {
            _raiseCommitRequired?.Invoke();
        }
        /// <summary>
        /// Restores the saved provider only when a suite exists, a non-empty id is stored, and an
        /// element with that UniqueId is found among the suite's elements. In every other case the
        /// provider stays null and GridColumns stays empty.
        /// </summary>
        private void LoadExistingGridProvider()
        {
            if (_suite == null || _asset == null || _asset.GridProviderElementId == Guid.Empty)
            {
                return;
            }

            ITestElement gridProvider = _suite.GetAllElements().FirstOrDefault(x => x.UniqueId == _asset.GridProviderElementId);

            if (gridProvider == null)
            {
                return;
            }

            _gridProviderElement = gridProvider;
            LoadGridColumns();
        }
        /// <summary>
        /// Saved rules whose ColumnIndex matches no loaded grid column are skipped. If no provider
        /// was restored, GridColumns is empty, so every rule is skipped, and a later
        /// CommitValidationManifest writes only what ValidationColumns holds. Plain rules are added
        /// before aggregated ones.
        /// </summary>
        private void LoadExistingManifestConfiguration()
        {
            if (_asset?.Manifest == null)
            {
                return;
            }
            _asset.Manifest.ValidationColumns.Each(column =>
            {
                GridColumn matchingColumn = GridColumns.FirstOrDefault(x => x.Index == column.ColumnIndex);
                if (matchingColumn == null)
                {
                    return;
                }
                ValidationColumns.Add(new ValidationColumnItemWrapper(column, matchingColumn.ColumnName));
            });
            _asset.Manifest.AggregateValidationColumns.Each(column =>
            {
                GridColumn matchingColumn = GridColumns.FirstOrDefault(x => x.Index == column.ColumnIndex);
                if (matchingColumn == null)
                {
                    return;
                }
                ValidationColumns.Add(new ValidationColumnItemWrapper(column, matchingColumn.ColumnName));
            });
            // Assigned to the field so that loading does not leave add mode or raise the commit
            // callback the way the setter would.
            _emptySetRequired = _asset.Manifest.EmptySetRequired;
        }
        /// <summary>
        /// Resets through the properties, so each change raises its notification. Clearing
        /// SelectedGridColumn before SelectedComparisonType means the comparison-type handler then
        /// sees a null column and turns the DateTime and tolerance flags off.
        /// </summary>
        private void SetDefaultValidationColumnSelections()
        {
            SelectedGridColumn = null;
            SelectedComparisonType = null;
            IsAggregate = false;
            SelectedAggregationType = null;
            TextComparisonValue = String.Empty;
            BoolComparisonValue = false;
            TextToleranceValue = String.Empty;
            DateTimeComparisonValue = DateTime.UtcNow;
            DateTimeToleranceInterval = DateTimeSectionType.Minute;
            DateTimeToleranceValue = 1;
            IgnoreCase = false;
            IgnoreLineEndings = false;
            TrimSpaces = false;
            IsInAddValidationColumnMode = false;
            AddValidationColumnMessage = string.Empty;
        }
        /// <summary>
        /// The picker only offers elements that implement IGridColumnProvider. A cancelled pick
        /// returns null and leaves everything unchanged. Rules already in ValidationColumns are
        /// kept as they are when the provider changes.
        /// </summary>
        private void SelectGridProviderElement()
        {
            ITestElement element = _assetPickerProvider.ShowAssetPicker(x => x is IGridColumnProvider, Strings.ValidationManifestAssetEditorViewModel_SelectGridProviderElement_Select_a_grid_asset);
            if (element == null)
            {
                return;
            }

            GridProviderElement = element;
            LoadGridColumns();
        }
        /// <summary>
        /// Both checks run before Clear, so a missing suite or an element that is not a column
        /// provider leaves the previous columns in place.
        /// </summary>
        private void LoadGridColumns()
        {
            if (_suite == null)
            {
                return;
            }

            var provider = GridProviderElement as IGridColumnProvider;
            if (provider == null)
            {
                return;
            }

            GridColumns.Clear();
            provider.GetColumns(_suite).Each(GridColumns.Add);
        }
        /// <summary>
        /// Type.GetType with throwOnError set to false returns null for a name it cannot resolve,
        /// and in that case the list is left empty. Otherwise the list holds the comparison types
        /// that ValueComparerFactory allows for the column type, and the first one is selected.
        /// </summary>
        private void SetComparisonTypes()
        {
            if (SelectedGridColumn == null)
            {
                return;
            }

            ComparisonTypes.Clear();

            Type columnType = Type.GetType(SelectedGridColumn.TypeName, false);
            if (columnType == null)
            {
                return;
            }

            ValueComparerFactory.GetValueComparisonTypes(columnType).Select(x => new EnumItemWrapper(x, x.GetDescription())).Each(ComparisonTypes.Add);

            SelectedComparisonType = ComparisonTypes.FirstOrDefault();
        }
        /// <summary>
        /// The list is filled only for column types that AggregatorFactory reports it can handle;
        /// for any other type it stays empty after Clear.
        /// </summary>
        private void SetAggregationTypes()
        {
            if (SelectedGridColumn == null)
            {
                return;
            }

            AggregationTypes.Clear();

            Type columnType = Type.GetType(SelectedGridColumn.TypeName, false);
            if (columnType == null)
            {
                return;
            }

            if (!AggregatorFactory.CanHandleType(columnType))
            {
                return;
            }

            GetAggregationTypes().Each(AggregationTypes.Add);

            SelectedAggregationType = AggregationTypes.FirstOrDefault();
        }
        /// <summary>
        /// Chooses which value editor applies. A DateTime column gets the date editor, a bool
        /// column gets the bool editor, and every other resolved type gets the text editor. For
        /// example, a decimal column compared with WithinPercentageTolerance gives IsTextComparison
        /// true and IsToleranceComparison true.
        /// </summary>
        private void SetComparisonValueVisibilityTriggers()
        {
            if (SelectedGridColumn == null)
            {
                IsDateTimeComparison = false;
                IsToleranceComparison = false;
                return;
            }

            Type columnType = Type.GetType(SelectedGridColumn.TypeName, false);
            if (columnType == null)
            {
                IsDateTimeComparison = false;
                IsToleranceComparison = false;
                return;
            }

            IsDateTimeComparison = columnType == typeof(DateTime);
            IsBoolComparison = columnType == typeof(bool);
            IsTextComparison = !IsDateTimeComparison && !IsBoolComparison;

            if (SelectedComparisonType == null)
            {
                IsToleranceComparison = false;
                return;
            }

            var comparisonType = (ValueComparisonType)SelectedComparisonType.Item;
            // Only the two tolerance comparison types need a tolerance input; every other
            // comparison type hides it.
            if (comparisonType == ValueComparisonType.WithinFixedTolerance || comparisonType == ValueComparisonType.WithinPercentageTolerance)
            {
                IsToleranceComparison = true;
            }
            else
            {
                IsToleranceComparison = false;
            }
        }
        /// <summary>
        /// For example, a string column with ExactValue gives true, while a string column with any
        /// other comparison type, or an int column with ExactValue, gives false.
        /// </summary>
        private void SetRequiresStringOptions()
        {
            if (SelectedGridColumn == null || SelectedComparisonType == null)
            {
                RequiresStringOptions = false;
                return;
            }

            Type columnType = Type.GetType(SelectedGridColumn.TypeName, false);
            if (columnType == null)
            {
                RequiresStringOptions = false;
                return;
            }
            var comparisonType = (ValueComparisonType)SelectedComparisonType.Item;

            RequiresStringOptions = columnType == typeof(string) && comparisonType == ValueComparisonType.ExactValue;
        }
        /// <summary>
        /// Checks are made in order, and the first failure sets AddValidationColumnMessage and adds
        /// nothing. The order is: column, comparison type, parsed value, comparer data, then the
        /// aggregation type when IsAggregate is set. On success the rule uses the grid column's
        /// Index, and the reset clears the message and leaves add mode.
        /// </summary>
        public void AddNewValidationColumn()
        {
            if (SelectedGridColumn == null)
            {
                AddValidationColumnMessage = Strings.ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_a_grid_column;
                return;
            }

            Type columnType = Type.GetType(SelectedGridColumn.TypeName, false);
            if (SelectedComparisonType == null)
            {
                AddValidationColumnMessage = Strings.ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_a_comparison_type;
                return;
            }

            var comparisonType = (ValueComparisonType)SelectedComparisonType.Item;

            object comparisonValue = GetComparisonValue(columnType);
            // A null result is reported as an invalid comparison value; GetComparisonValue returns
            // null when the text does not produce a value for the column type.
            if (comparisonValue == null)
            {
                AddValidationColumnMessage = Strings.ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Invalid_comparison_value;
                return;
            }

            string comparerData = GetComparerData(columnType, comparisonType);
            // An empty string is valid and means the rule carries no comparer data. Only null,
            // which GetTextComparerData returns when the tolerance text yields no value, is
            // rejected.
            if (comparerData == null)
            {
                AddValidationColumnMessage = Strings.ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Invalid_tolerance_value;
                return;
            }

            ValidationColumnBase validationColumn;
            ValidationColumnItemWrapper validationColumnItemWrapper;
            if (IsAggregate)
            {
                if (SelectedAggregationType == null)
                {
                    AddValidationColumnMessage = Strings.ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_an_aggregation_type;
                    return;
                }

                var aggregationType = (AggregationType)SelectedAggregationType.Item;

                validationColumn = new AggregatedValidationColumn(SelectedGridColumn.Index, comparisonType, comparerData, comparisonValue, aggregationType);
            }
            else
            {
                validationColumn = new ValidationColumn(SelectedGridColumn.Index, comparisonType, comparerData, comparisonValue);
            }
            validationColumnItemWrapper = new ValidationColumnItemWrapper(validationColumn, SelectedGridColumn.ColumnName);
            ValidationColumns.Add(validationColumnItemWrapper);
            SetDefaultValidationColumnSelections();
        }
        /// <summary>
        /// Bool and DateTime rules need no typed value, while text rules need
        /// IsTextComparisonValueValid. A tolerance comparison on a text column also needs a
        /// non-blank TextToleranceValue. For example, an int column with WithinFixedTolerance,
        /// value "5" and a blank tolerance gives false. Parsing is not checked here;
        /// AddNewValidationColumn parses the text.
        /// </summary>
        private bool CanAddNewValidationColumn()
        {
            bool isValidComparisonValueProvided = (IsTextComparison && IsTextComparisonValueValid()) || IsBoolComparison || IsDateTimeComparison;
            bool isValidToleranceValueProvided = (IsTextComparison && !string.IsNullOrWhiteSpace(TextToleranceValue)) || (IsDateTimeComparison && DateTimeToleranceValue > 0) || IsDateTimeComparison;

            if (!IsToleranceComparison)
            {
                return isValidComparisonValueProvided;
            }

            return isValidComparisonValueProvided && isValidToleranceValueProvided;
        }
        /// <summary>
        /// A string column with any comparison type other than ExactValue needs no comparison text.
        /// Every other text-edited column needs non-blank text, so an int column with ExactValue
        /// and the value "  " gives false.
        /// </summary>
        private bool IsTextComparisonValueValid()
        {
            if (SelectedGridColumn == null || SelectedComparisonType == null)
            {
                return false;
            }

            Type columnType = Type.GetType(SelectedGridColumn.TypeName, false);
            if (columnType == null)
            {
                return false;
            }

            var comparisonType = (ValueComparisonType)SelectedComparisonType.Item;

            if (columnType == typeof(string) && comparisonType != ValueComparisonType.ExactValue)
            {
                return true;
            }

            return !string.IsNullOrWhiteSpace(TextComparisonValue);
        }
        /// <summary>
        /// Keeps the selection at the removed position, clamped to the new end. With three rules,
        /// removing index 2 leaves two, and the index drops to 1, the new last rule. Removing index
        /// 0 selects the rule that moved into position 0. Removing the only rule clears the
        /// selection.
        /// </summary>
        private void RemoveValidationColumn()
        {
            if (SelectedValidationColumn == null)
            {
                return;
            }

            int indexOfValidationColumnToRemove = ValidationColumns.IndexOf(SelectedValidationColumn);

            ValidationColumns.RemoveAt(indexOfValidationColumnToRemove);

            if (ValidationColumns.Count < 1)
            {
                SelectedValidationColumn = null;
                return;
            }

            while (indexOfValidationColumnToRemove >= ValidationColumns.Count)
            {
                indexOfValidationColumnToRemove--;
            }

            SelectedValidationColumn = ValidationColumns[indexOfValidationColumnToRemove];
        }
        /// <summary>
        /// DateTime values are stored through ToUniversalTime, so a Utc value is kept as it is and
        /// a Local or Unspecified value is converted from local time. Bool values are returned
        /// boxed, and everything else is parsed from the text using the column's type.
        /// </summary>
        private object GetComparisonValue(Type columnType)
        {
            if (IsDateTimeComparison)
            {
                return DateTimeComparisonValue.ToUniversalTime();
            }

            if (IsBoolComparison)
            {
                return BoolComparisonValue;
            }

            return columnType.ParseObjectFromString(TextComparisonValue);

        }
        /// <summary>
        /// Only ExactValue and the two tolerance comparisons carry comparer data; every other
        /// comparison type gets an empty string, as do bool columns.
        /// </summary>
        private string GetComparerData(Type columnType, ValueComparisonType comparisonType)
        {
            if (comparisonType != ValueComparisonType.ExactValue && comparisonType != ValueComparisonType.WithinFixedTolerance && comparisonType != ValueComparisonType.WithinPercentageTolerance)
            {
                return string.Empty;
            }

            if (IsBoolComparison)
            {
                return string.Empty;
            }

            if (IsDateTimeComparison)
            {
                return GetDateTimeComparerData(comparisonType);
            }

            return GetTextComparerData(columnType, comparisonType);
        }
        /// <summary>
        /// A fixed tolerance is converted to ticks. The int value is multiplied by a long TimeSpan
        /// constant, so the product is computed as a long. For example, 5 minutes gives 5 ×
        /// 600,000,000 = 3,000,000,000 ticks. An interval not listed leaves the tolerance at 0.
        /// Other comparison types pass DateTimeToleranceValue through unconverted.
        /// </summary>
        private string GetDateTimeComparerData(ValueComparisonType comparisonType)
        {
            if (comparisonType == ValueComparisonType.WithinFixedTolerance)
            {
                long tolerance = 0;
                switch (DateTimeToleranceInterval)
                {
                    case DateTimeSectionType.Day:
                        tolerance = DateTimeToleranceValue * TimeSpan.TicksPerDay;
                        break;
                    case DateTimeSectionType.Hour:
                        tolerance = DateTimeToleranceValue * TimeSpan.TicksPerHour;
                        break;
                    case DateTimeSectionType.Second:
                        tolerance = DateTimeToleranceValue * TimeSpan.TicksPerSecond;
                        break;
                    case DateTimeSectionType.Minute:
                        tolerance = DateTimeToleranceValue * TimeSpan.TicksPerMinute;
                        break;
                    case DateTimeSectionType.Millisecond:
                        tolerance = DateTimeToleranceValue * TimeSpan.TicksPerMillisecond;
                        break;
                }

                return ValidationColumnHelper.BuildComparerDataXmlString(comparisonType, tolerance);
            }

            return ValidationColumnHelper.BuildComparerDataXmlString(comparisonType, DateTimeToleranceValue);
        }
        /// <summary>
        /// String columns store the trim, case and line-ending flags. For other types the tolerance
        /// text is parsed with the column's type, even for ExactValue, and a null parse result
        /// makes the caller reject the rule.
        /// </summary>
        private string GetTextComparerData(Type columnType, ValueComparisonType comparisonType)
        {
            if (columnType == typeof(string))
            {
                return ValidationColumnHelper.BuildComparerDataXmlString(comparisonType, TrimSpaces, IgnoreCase, IgnoreLineEndings);
            }

            object toleranceObject = columnType.ParseObjectFromString(TextToleranceValue);
            if (toleranceObject != null)
            {
                return ValidationColumnHelper.BuildComparerDataXmlString(comparisonType, toleranceObject);
            }

            return null;
        }
        /// <summary>
        /// Rewrites the asset from the editor state. The provider id falls back to Guid.Empty when
        /// no provider is set, and an existing manifest has both rule lists cleared before
        /// refilling. Each wrapper goes to the list matching IsAggregated, and its Item is cast to
        /// that list's type.
        /// </summary>
        public void CommitValidationManifest()
        {
            _asset.GridProviderElementId = GridProviderElement?.UniqueId ?? Guid.Empty;

            if (_asset.Manifest == null)
            {
                _asset.Manifest = new ValidationManifest();
            }
            else
            {
                _asset.Manifest.ValidationColumns.Clear();
                _asset.Manifest.AggregateValidationColumns.Clear();
            }

            ValidationColumns.Each(column =>
            {
                if (column.IsAggregated)
                {
                    _asset.Manifest.AggregateValidationColumns.Add((AggregatedValidationColumn)column.Item);
                }
                else
                {
                    _asset.Manifest.ValidationColumns.Add((ValidationColumn)column.Item);
                }
            });

            _asset.Manifest.EmptySetRequired = EmptySetRequired;
        }
        /// <summary>
        /// Detaches both handlers that OnLoaded attached, so a later OnLoaded starts again from a
        /// single subscription.
        /// </summary>
        private void OnUnloaded()
        {
            ValidationColumns.CollectionChanged -= RaiseCommitRequired;

            PropertyChanged -= OnPropertyChanged;
        }
        /// <summary>
        /// On every column change the same cached wrapper instances are added back into
        /// AggregationTypes, in the order Enum.GetValues returns the values.
        /// </summary>
        private IEnumerable<EnumItemWrapper> GetAggregationTypes()
        {
            return _aggregationTypes ?? (_aggregationTypes = Enum
                .GetValues(typeof(AggregationType))
                .OfType<AggregationType>()
                .Select(x => new EnumItemWrapper(x, x.GetEnumValueFriendlyName()))
                .ToList());
        }
    }
}
