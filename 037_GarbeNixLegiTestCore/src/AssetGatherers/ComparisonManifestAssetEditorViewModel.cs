/*
 * Drives the editor for a comparison manifest asset: choosing left and right grid providers,
 * gathering their columns and seeding default comparison column mappings. The constructor resolves
 * the stored provider ids through the owning suite. It opens on the main edit page when both
 * column lists are filled, and on the gathering page otherwise. Gathering empties the view-model
 * and asset column lists, then calls GetColumns on a background thread. Results and errors come
 * back through BeginDispatch, where the columns are copied into both lists, CommitRequired is
 * raised and default mappings are built. The asset is mutated in place throughout.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers              
{
    public class ComparisonManifestAssetEditorViewModel : ComparisonManifestEditorBase
    {
        /// <summary>
        /// The base call uses null-conditional access because it runs before the null check below;
        /// a null asset still ends in ArgumentNullException.
        /// </summary>
        public ComparisonManifestAssetEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ComparisonManifestAsset asset, IAssetPickerProvider assetPickerProvider)
            : base(token, dispatcher, dialogProvider, asset?.Manifest, asset?.LeftColumns, asset?.RightColumns)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            if (assetPickerProvider == null)
            {
                throw new ArgumentNullException("assetPickerProvider");
            }

            _asset = asset;
            _assetPickerProvider = assetPickerProvider;

            // Both lists must be non-empty to skip gathering; for example, 5 left columns and 0
            // right columns still opens on GatherMetadata.
            if (_asset.LeftColumns.Any() && _asset.RightColumns.Any())
            {
                SetDefaultPage(ComparisonManifestEditorPage.MainEdit);
            }
            else
            {
                SetDefaultPage(ComparisonManifestEditorPage.GatherMetadata);
            }

            // Stored ids are resolved only when the asset has an effective owning suite. An id
            // that does not resolve to an ITestElement leaves that provider null and its name
            // empty.
            var owningsuite = asset.EffectiveOwningSuite();

            if (owningsuite != null)
            {
                _leftGridProvider = owningsuite.FindTestObject(asset.LeftGridProviderElementId) as ITestElement;

                if (_leftGridProvider != null)
                {

                    _leftGridName = _leftGridProvider.GetDescriptivePath();
                }

                _rightGridProvider = owningsuite.FindTestObject(asset.RightGridProviderElementId) as ITestElement;

                if (_rightGridProvider != null)
                {

                    _rightGridName = _rightGridProvider.GetDescriptivePath();
                }
            }

            ReloadColumnsCommand = new RelayCommand(ReloadColumns);
            SelectLeftGridProviderAssetCommand = new RelayCommand(SelectLeftGridAsset);
            SelectRightGridProviderAssetCommand = new RelayCommand(SelectRightGridAsset);
            GatherColumnsCommand = new RelayCommand(GatherColumns);
            CancelGatherColumnsCommand = new RelayCommand(CancelGatherColumns);
        }

        public event EventHandler<EventArgs> CommitRequired;

        /// <summary>
        /// Leaving for the main page turns off the cancel option that ReloadColumns turned on.
        /// </summary>
        protected override void ReturnToMainPage()
        {
            CanCancelGather = false;
            base.ReturnToMainPage();
        }

        protected override void OnCommitRequired()
        {
            CommitRequired.Raise(this);
        }

        /// <summary>
        /// Returns to the gathering page with CanCancelGather set; ReturnToMainPage and a
        /// successful gather clear it again.
        /// </summary>
        private void ReloadColumns()
        {
            CanCancelGather = true;
            Page = ComparisonManifestEditorPage.GatherMetadata;
        }

        private void SelectRightGridAsset()
        {
            // The picker offers only IGridColumnProvider elements, and GatherColumnsTask relies on
            // that when it casts the providers.
            var gridProvider = _assetPickerProvider.ShowAssetPicker(x => x is IGridColumnProvider, "The right grid");

            if (gridProvider != null)
            {
                RightGridProvider = gridProvider;
                RightGridName = gridProvider.GetDescriptivePath();

                if (_asset != null)
                {
                    // The UniqueId is stored so that the constructor can resolve the same provider
                    // the next time the asset is edited.
                    _asset.RightGridProviderElementId = gridProvider.UniqueId;
                }
            }
        }

        private void SelectLeftGridAsset()
        {
            var gridProvider = _assetPickerProvider.ShowAssetPicker(x => x is IGridColumnProvider, "The left grid");

            if (gridProvider != null)
            {
                LeftGridProvider = gridProvider;
                LeftGridName = gridProvider.GetDescriptivePath();

                if (_asset != null)
                {
                    _asset.LeftGridProviderElementId = gridProvider.UniqueId;
                }
            }
        }

        private const string CanCancelGatherPropertyName = "CanCancelGather";

        private bool _canCancelGather;

        /// <summary>
        /// Set by ReloadColumns, and cleared by ReturnToMainPage and by a successful gather; a
        /// failed gather leaves it unchanged.
        /// </summary>
        public bool CanCancelGather
        {
            get
            {
                return _canCancelGather;
            }
            set
            {
                if (_canCancelGather == value) return;
                _canCancelGather = value;
                RaisePropertyChanged(CanCancelGatherPropertyName);
            }
        }

        private bool _gatherTaskRunning;

        public bool GatherTaskRunning
        {
            get
            {
                return _gatherTaskRunning;
            }
            set
            {
                if (_gatherTaskRunning == value) return;
                _gatherTaskRunning = value;
                RaisePropertyChanged();
            }
        }

        private readonly ComparisonManifestAsset _asset;

        private ITestElement _leftGridProvider;

        /// <summary>
        /// Null assignments are ignored, so once a provider is set it can be replaced but not
        /// cleared; the right provider follows the same rule.
        /// </summary>
        private ITestElement LeftGridProvider
        {
            get
            {
                return _leftGridProvider;
            }
            set
            {
                if (value == null) return;
                _leftGridProvider = value;
                RaisePropertyChanged(() => LeftGridProvider);
            }
        }

        private ITestElement _rightGridProvider;
        private readonly IAssetPickerProvider _assetPickerProvider;

        private ITestElement RightGridProvider
        {
            get
            {
                return _rightGridProvider;
            }
            set
            {
                if (value == null) return;
                _rightGridProvider = value;
                RaisePropertyChanged(() => RightGridProvider);
            }
        }

        /// <summary>
        /// Both names start empty rather than null and stay empty until a provider is resolved or
        /// picked.
        /// </summary>
        private string _rightGridName = string.Empty;

        public string RightGridName
        {
            get { return _rightGridName; }

            set
            {
                if (_rightGridName == value) return;
                _rightGridName = value;
                RaisePropertyChanged();
            }
        }

        private string _leftGridName = string.Empty;

        public string LeftGridName
        {
            get { return _leftGridName; }

            set
            {
                if (_leftGridName == value) return;
                _leftGridName = value;
                RaisePropertyChanged();
            }
        }

        private Thread _gatherThread;

        /// <summary>
        /// An abort that lands before BeginDispatch ends GatherColumnsTask through its
        /// ThreadAbortException handler. The column lists, already emptied by GatherColumns, stay
        /// empty, and the busy flags are cleared here instead.
        /// </summary>
        private void CancelGatherColumns()
        {
            _gatherThread?.SafeAbort();

            _gatherThread = null;

            IsBusy = false;
            GatherTaskRunning = false;
        }

        private void GatherColumns()
        {
            // Both providers must be set before anything is cleared; otherwise an error dialog is
            // shown and the existing columns are kept.
            if (LeftGridProvider == null)
            {
                DialogProvider.ShowError("No left grid selected", "Please select a left grid.");
                return;
            }

            if (RightGridProvider == null)
            {
                DialogProvider.ShowError("No right grid selected", "Please select a right grid.");
                return;
            }

            IsBusy = true;

            // The view-model lists and the asset lists are emptied here and later refilled from
            // the same results on the dispatcher, so they hold matching contents.
            LeftColumns.Clear();
            _asset.LeftColumns.Clear();

            RightColumns.Clear();
            _asset.RightColumns.Clear();

            GatherTaskRunning = true;

            // GetColumns runs on a separate thread, and the thread is kept in a field so that
            // CancelGatherColumns can abort it.
            _gatherThread = new Thread(GatherColumnsTask);
            _gatherThread.Start();
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exceptions unknown")]
        private void GatherColumnsTask()
        {
            try
            {
                // A provider resolved by id in the constructor is not filtered by type, so an
                // element that is not an IGridColumnProvider throws InvalidCastException here; the
                // general handler then reports it like any other failure.
                var leftcolumns = ((IGridColumnProvider)LeftGridProvider).GetColumns(_asset.EffectiveOwningSuite());
                var rightcolumns = ((IGridColumnProvider)RightGridProvider).GetColumns(_asset.EffectiveOwningSuite());

                // Collections and properties that may be bound to the UI are changed only inside
                // the dispatched action, never on the worker thread.
                BeginDispatch(
                  () =>
                  {
                      leftcolumns.Each(_asset.LeftColumns.Add);
                      leftcolumns.Each(LeftColumns.Add);

                      rightcolumns.Each(_asset.RightColumns.Add);
                      rightcolumns.Each(RightColumns.Add);

                      CommitRequired.Raise(this);

                      // Runs after both asset column lists are filled, because the default
                      // mappings are built from _asset.LeftColumns and _asset.RightColumns.
                      DefaultComparisonColumnsAndMoveToMainPage();

                      CanCancelGather = false;
                      IsBusy = false;
                      GatherTaskRunning = false;
                  });
            }
            catch (ThreadAbortException)
            {
                // Reached when CancelGatherColumns aborts the thread; that method has already
                // reset the flags, so nothing else is done.
                return;
            }
            catch (Exception exc)
            {
                // A failure resets the busy flags but leaves the page and CanCancelGather
                // unchanged, with both column lists still empty.
                BeginDispatch(
                  () =>
                  {
                      IsBusy = false;
                      GatherTaskRunning = false;
                      DialogProvider.ShowError("Could not load columns", exc.Message);
                  });
            }
        }

        /// <summary>
        /// Adds a mapping only when both type names resolve through Type.GetType and
        /// TypeCompatibilityMap yields a comparison type; unresolved names are skipped instead of
        /// throwing. Each added mapping uses StringMatch and an empty string, refers to columns by
        /// index, and carries both column names.
        /// </summary>
        private static void AddComparisonColumn(GridColumn leftColumn, GridColumn rightColumn, ICollection<ComparisonColumnMapping> comparisonColumnMappings)
        {
            var leftType = Type.GetType(leftColumn.TypeName, false);
            var rightType = Type.GetType(rightColumn.TypeName, false);

            if (leftType != null && rightType != null && TypeCompatibilityMap.GetComparisonType(leftType, rightType) != null)
            {

                comparisonColumnMappings.Add(new ComparisonColumnMapping(leftColumn.Index, rightColumn.Index, ValueComparisonType.StringMatch, string.Empty, leftColumn.ColumnName, rightColumn.ColumnName));
            }
        }

        /// <summary>
        /// Defaults are built only when the manifest has no key mappings or comparison mappings
        /// yet, so gathering again over a configured manifest keeps its mappings.
        /// </summary>
        private void DefaultComparisonColumnsAndMoveToMainPage()
        {
            Page = ComparisonManifestEditorPage.MainEdit;

            if (_asset.Manifest.KeyColumnMappings.Count + _asset.Manifest.ComparisonColumnMappings.Count > 0)
            {
                return;
            }

            // Two candidate sets are built: pairs by position and pairs by case-insensitive name.
            // For example, left (Id, Name, Age) against right (ID, Age, Name), where Name is text
            // and Age is numeric, gives 1 pair by position (only Id/ID is compatible) but 3 pairs
            // by name.
            var comparisonColumnsByOrder = new List<ComparisonColumnMapping>();
            var comparisonColumnsByName = new List<ComparisonColumnMapping>();

            for (var i = 0; i < _asset.LeftColumns.Count; i++)
            {
                var leftColumn = _asset.LeftColumns[i];

                if (_asset.RightColumns.Count > i)
                {
                    var rightColumn = _asset.RightColumns[i];

                    AddComparisonColumn(leftColumn, rightColumn, comparisonColumnsByOrder);
                }

                // FirstOrDefault takes the first match, so when right column names repeat after
                // case folding, the left column maps to the earliest one.
                var rightColumnByName = _asset.RightColumns.FirstOrDefault(x => string.Equals(x.ColumnName, leftColumn.ColumnName, StringComparison.OrdinalIgnoreCase));

                if (rightColumnByName != null)
                {
                    AddComparisonColumn(leftColumn, rightColumnByName, comparisonColumnsByName);
                }
            }

            // Name matching wins only when it yields strictly more mappings; a tie keeps the
            // positional set.
            if (comparisonColumnsByName.Count > comparisonColumnsByOrder.Count)
            {
                comparisonColumnsByName.Each(_asset.Manifest.ComparisonColumnMappings.Add);
            }
            else
            {
                comparisonColumnsByOrder.Each(_asset.Manifest.ComparisonColumnMappings.Add);
            }

            // Mirrors the manifest's mappings into the view model's ComparisonColumnMappings
            // collection.
            _asset.Manifest.ComparisonColumnMappings.Each(ComparisonColumnMappings.Add);
        }

        public RelayCommand ReloadColumnsCommand { get; private set; }

        public RelayCommand SelectLeftGridProviderAssetCommand { get; private set; }

        public RelayCommand SelectRightGridProviderAssetCommand { get; private set; }

        public RelayCommand GatherColumnsCommand { get; private set; }

        public RelayCommand CancelGatherColumnsCommand { get; private set; }
    }
}
