/*
 * Drives an impact-analysis screen for copying report server catalog items from a source server to
 * a target folder on a target server. When a LoadedMessage arrives for this instance, it builds a
 * ReportServerMover, resolves dependencies and impact on a worker task, and then fills ItemsToMove
 * and ItemDependencies on the UI thread before asking itself to select every resolved item.
 * CopyReportsCommand later copies that selection with the same mover and reports warnings through
 * a FinishedProcessingMessage. All messages go through the default messenger keyed by InstanceId,
 * and IsBusy is true while either background task runs.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.Common.Providers.Ssrs.Properties;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    public sealed class ImpactAnalysisViewModel : AlsavioViewModelBase
    {
        /// <summary>
        /// These constants are passed to RaisePropertyChanged. SourceServer, TargetServer,
        /// ReportsToMove and TargetFolder are auto-properties, so this class never raises their
        /// constants.
        /// </summary>
        public const string SourceServerPropertyName = "SourceServer";

        public const string TargetServerPropertyName = "TargetServer";

        public const string ReportsToMovePropertyName = "ReportsToMove";

        public const string ItemsToMovePropertyName = "ItemsToMove";

        public const string ItemDependenciesPropertyName = "ItemDependencies";

        public const string IsBusyPropertyName = "IsBusy";

        public const string TargetFolderPropertyName = "TargetFolder";

        private string _defaultDataSetPath;
        private string _defaultDataSourcePath;
        private bool _isBusy;
        private ObservableCollection<ImpactedItem> _itemDependencies;
        private ObservableCollection<CatalogItemCopyInfo> _itemsToMove;
        /// <summary>
        /// Created anew by each evaluation and reused by CopyReports, so a copy acts on the servers
        /// that were set when dependencies were last evaluated.
        /// </summary>
        private ReportServerMover _reportMover;
        private ObservableCollection<CatalogItemCopyInfo> _selectedItems;

        public ImpactAnalysisViewModel()
        {
            CopyReportsCommand = new RelayCommand(CopyReports);

            // Each registration uses InstanceId as its token, so only messages sent with that same
            // token reach this instance.
            Messenger.Default.Register<LoadedMessage>(this, InstanceId, message => { EvaluateDependencies(); });

            Messenger.Default.Register<SelectAllItemsMessage>(this, InstanceId, message => { SelectAllItems(); });

            Messenger.Default.Register<UnloadedMessage>(this, InstanceId, message => { Cleanup(); });
        }

        public ICommand CopyReportsCommand { get; private set; }

        public Uri SourceServer { get; set; }

        public Uri TargetServer { get; set; }

        public string TargetFolder { get; set; }

        /// <summary>
        /// The worker task in EvaluateDependencies reads this and TargetFolder, so both must be set
        /// before the LoadedMessage arrives.
        /// </summary>
        public IEnumerable<ReportMetadata> ReportsToMove { get; set; }

        private void SelectAllItems()
        {
            // Adds every item of ItemsToMove to the current SelectedItems. EvaluateDependencies
            // first replaces SelectedItems with an empty collection, so after an evaluation the
            // selection matches the resolved list.
            ItemsToMove.ToList().ForEach(SelectedItems.Add);
        }
        
        /// <summary>
        /// Copy all reports that have been selected
        /// to the target server.
        /// </summary>
        private void CopyReports()
        {
            // With nothing selected there is nothing to copy, and IsBusy is left unchanged.
            if (SelectedItems == null || !SelectedItems.Any())
            {
                return;
            }

            IsBusy = true;

            // Takes a snapshot on the UI thread, so later changes to SelectedItems do not affect
            // the enumeration on the worker task.
            var reportsToBeCopied = SelectedItems.ToList();

            // The scheduler is captured on the calling thread so that the continuation runs there
            // and can update IsBusy and bound state. FromCurrentSynchronizationContext throws when
            // no synchronization context is present.
            var schedulerUiThread = TaskScheduler.FromCurrentSynchronizationContext();

            // Runs the copy on a thread-pool task with the mover from the last evaluation. The
            // continuation runs whether the copy succeeds or faults, and it clears IsBusy in both
            // cases.
            Task<IEnumerable<ReportItemWarning>>.Factory.StartNew(() => _reportMover.CopyReports(reportsToBeCopied))
                .ContinueWith(returnValue =>
                {
                    // A copy failure is reported as error warnings instead of reading Result.
                    Messenger.Default.Send(new FinishedProcessingMessage {Warnings = returnValue.IsFaulted
                        ? returnValue.Exception.InnerExceptions.Select(e => new ReportItemWarning {Message = e.Message, Severity = "Error"}).ToList()
                        : returnValue.Result}, InstanceId);
                    IsBusy = false;
                }, schedulerUiThread);
        }

        /// <summary>
        /// Resolve the dependencies of the reports to move
        /// and calculate their impact on the target server.
        /// </summary>
        private void EvaluateDependencies()
        {
            IsBusy = true;

            // Each evaluation starts with a fresh, empty selection.
            SelectedItems = new ObservableCollection<CatalogItemCopyInfo>();

            _reportMover = new ReportServerMover(SourceServer, TargetServer);

            var schedulerUiThread = TaskScheduler.FromCurrentSynchronizationContext();

            Task<Tuple<IEnumerable<CatalogItemCopyInfo>, IEnumerable<ImpactedItem>>>.Factory.StartNew(() =>
            {
                // ToList materialises the resolved items once, so CalculateImpact and the
                // completion handler work on the same items instead of running resolution again.
                var evaluatedCatalogItems = _reportMover.ResolveDependencies(ReportsToMove, TargetFolder).ToList();
                var impactedItems = _reportMover.CalculateImpact(evaluatedCatalogItems);
                return new Tuple<IEnumerable<CatalogItemCopyInfo>, IEnumerable<ImpactedItem>>(evaluatedCatalogItems,
                    impactedItems);
            }).ContinueWith(EvaluateDependenciesComplete, schedulerUiThread);
        }

        /// <summary>
        /// Runs on the UI thread. Reading Result rethrows a fault from the worker as an
        /// AggregateException, which is caught and turned into error warnings. On success, the
        /// resolved items are filtered and deduplicated before they replace ItemsToMove and
        /// ItemDependencies.
        /// </summary>
        private void EvaluateDependenciesComplete(Task<Tuple<IEnumerable<CatalogItemCopyInfo>, IEnumerable<ImpactedItem>>> evaluateDependenciesTask)
        {
            var warnings = new List<ReportItemWarning>();

            try
            {
                // A null tuple leaves both collections as they were, but the select-all message
                // below is still sent.
                if(evaluateDependenciesTask.Result != null)
                {
                    var resolvedItemsToMove = new ObservableCollection<CatalogItemCopyInfo>();

                    foreach (var catalogItemCopyInfo in evaluateDependenciesTask.Result.Item1)
                    {
                        // Items that lack a source path, target path or name are dropped and never
                        // listed.
                        if (catalogItemCopyInfo.SourceFullPath == null) continue;
                        if (catalogItemCopyInfo.TargetFullPath == null) continue;
                        if (catalogItemCopyInfo.Name == null) continue;

                        // Compares each item with the items kept so far. Paths and name match
                        // case-insensitively, while item type and the three flags must match
                        // exactly. For example, "/Sales/Orders" and "/sales/orders" with equal
                        // other fields count as one item, and only the first is kept. Each item
                        // scans the whole kept list.
                        var exists = resolvedItemsToMove.FirstOrDefault(x => string.Equals(x.SourceFullPath, catalogItemCopyInfo.SourceFullPath, StringComparison.OrdinalIgnoreCase) &&
                            string.Equals(x.TargetFullPath, catalogItemCopyInfo.TargetFullPath, StringComparison.OrdinalIgnoreCase) &&
                            string.Equals(x.Name, catalogItemCopyInfo.Name, StringComparison.OrdinalIgnoreCase) &&
                            x.ItemType == catalogItemCopyInfo.ItemType
                            && x.OverwriteExisting.Equals(catalogItemCopyInfo.OverwriteExisting)
                            && x.CreatePath.Equals(catalogItemCopyInfo.CreatePath)
                            && x.CopyItem.Equals(catalogItemCopyInfo.CopyItem));

                        if (exists == null)
                        {
                            resolvedItemsToMove.Add(catalogItemCopyInfo);
                        }
                    }

                    var impactedItems = new ObservableCollection<ImpactedItem>(evaluateDependenciesTask.Result.Item2);

                    // Replacing the collections raises property-change notifications, so bound
                    // views switch to the new lists.
                    ItemsToMove = resolvedItemsToMove;

                    ItemDependencies = impactedItems;
                }

                // This sends with InstanceId, matching the registration in the constructor.
                Messenger.Default.Send(new SelectAllItemsMessage(), InstanceId);

                IsBusy = false;
            }
            catch (AggregateException exception)
            {
                // A general message comes first, followed by one error warning for each inner
                // exception.
                warnings.Add(new ReportItemWarning
                {
                    Message = Strings.ImpactAnalysisViewModel_EvaluateDependenciesComplete_There_was_an_issue_analyzing_dependencies_for_the_reports__Please_contact_support_and_provide_the_error_messages_contained_in_this_log_,
                    Severity = "Error"
                });

                warnings.AddRange(
                    exception.InnerExceptions.Select(innerException => new ReportItemWarning
                    {
                        Message = innerException.Message,
                        Severity = "Error"
                    }));

                // Sent with InstanceId, like the message in CopyReports.
                Messenger.Default.Send(new FinishedProcessingMessage {Warnings = warnings}, InstanceId);

                IsBusy = false;
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public ObservableCollection<CatalogItemCopyInfo> ItemsToMove
        {
            get { return _itemsToMove; }
            // Comparison is by reference. Assigning the same collection raises nothing, and
            // changes inside the collection are reported by the collection itself, not by this
            // setter.
            set
            {
                if (_itemsToMove == value)
                {
                    return;
                }

                _itemsToMove = value;

                RaisePropertyChanged(ItemsToMovePropertyName);
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public ObservableCollection<ImpactedItem> ItemDependencies
        {
            get { return _itemDependencies; }
            set
            {
                if (_itemDependencies == value)
                {
                    return;
                }

                _itemDependencies = value;

                RaisePropertyChanged(ItemDependenciesPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value to represent activity is occurring behind the scenes.
        /// </summary>
        /// <value>
        /// True or false determining if this value is currently running.
        /// </value>
        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;

                RaisePropertyChanged(IsBusyPropertyName);
            }
        }

        public string DefaultDataSourcePath
        {
            get { return _defaultDataSourcePath; }
            set
            {
                if (_defaultDataSourcePath == value)
                {
                    return;
                }

                _defaultDataSourcePath = value;
                RaisePropertyChanged("DefaultDataSourcePath");
            }
        }

        public string DefaultDataSetPath
        {
            get { return _defaultDataSetPath; }
            set
            {
                if (_defaultDataSetPath == value)
                {
                    return;
                }

                _defaultDataSetPath = value;
                RaisePropertyChanged("DefaultDataSetPath");
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public ObservableCollection<CatalogItemCopyInfo> SelectedItems
        {
            // Replaced on each evaluation and filled by SelectAllItems. CopyReports reads whatever
            // it holds when the command runs.
            get { return _selectedItems; }
            set
            {
                if (_selectedItems == value)
                {
                    return;
                }

                _selectedItems = value;

                RaisePropertyChanged("SelectedItems");
            }
        }
    }
}
