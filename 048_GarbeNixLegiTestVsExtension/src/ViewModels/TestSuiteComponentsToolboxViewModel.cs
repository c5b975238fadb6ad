/*
 * Backs a toolbox that lists three kinds of addable items (assertions, assets and test steps),
 * each held in an observable collection and exposed to the view through a CollectionViewSource
 * that can be grouped and sorted. LoadAssets runs ElementManager.Initialize on a background task,
 * then fills the collections on the captured UI context and attaches them as view sources.
 * Messenger messages drive re-sorting, the selected group name and add requests. The selected
 * group name decides which of the three selected items an add acts on, and both the double-click
 * command and the add message end in OnAddSelectedItem.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Data;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Enums;
using GarbeNix.LegiTest.VsExtension.Helper;
using GarbeNix.LegiTest.VsExtension.Messages;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
    [ComVisible(false)]
    public class TestSuiteComponentsToolboxViewModel : AlsavioViewModelBase
    {
        #region Fields

        private bool _isBusy;
        private MessageMenuItem _selectedAssertion;
        private MessageMenuItem _selectedAsset;
        private MessageMenuItem _selectedTestStep;
        private string _selectedGroupName;

        /// <summary>
        /// These names are raised by the SelectedGroupName setter, because the four area flags are
        /// computed from the group name and have no setters of their own to notify.
        /// </summary>
        private const string ActionsSelectedPropertyName = "ActionsSelected";
        private const string AssertionsSelectedPropertyName = "AssertionsSelected";
        private const string AssetsSelectedPropertyName = "AssetsSelected";
        private const string NoTypeSelectedPropertyName = "NoTypeSelected";

        #endregion Fields

        #region Properties

        public IDialogProvider DialogProvider { get; private set; }

        public TestSuiteComponentsToolboxViewModel(IDialogProvider dialogProvider)
        {
            if (dialogProvider == null) { throw new ArgumentNullException("dialogProvider"); }

            // The collections and view sources are created before the Messenger registrations so
            // that a sort or add message handled right after registering finds them in place.
            DialogProvider = dialogProvider;
            TestAssets = new ObservableCollection<MessageMenuItem>();
            TestAssertions = new ObservableCollection<MessageMenuItem>();
            TestSteps = new ObservableCollection<MessageMenuItem>();
            FilteredTestAssets = new CollectionViewSource();
            FilteredTestAssertions = new CollectionViewSource();
            FilteredTestSteps = new CollectionViewSource();

            // The add message carries nothing that is used, and it takes the same path as the
            // toolbox command.
            Messenger.Default.Register<AddItemRequestedMessage>(this, _ => OnAddSelectedItem());
            Messenger.Default.Register<SortItemsRequestedMessage>(this, (x) => OnSortItems(x.SortKind));
            Messenger.Default.Register<GroupSelectedChangedMessage>(this, OnSetSelectedGroupName);

            AddItemCommand = new RelayCommand(OnToolboxDoubleClick);

            // The field is set directly, so no change notification is raised here; later changes
            // arrive through GroupSelectedChangedMessage and the property setter, which does
            // notify.
            if (!string.IsNullOrEmpty(VsExtensionPackage.LastSelectedGroupName))
            {
                _selectedGroupName = VsExtensionPackage.LastSelectedGroupName;
            }
        }

        private void OnSortItems(SortKind sortKind)
        {
            // All group and sort descriptions are cleared first so that repeated sort requests
            // replace the previous ordering instead of stacking on it.
            FilteredTestAssets.GroupDescriptions.Clear();
            FilteredTestAssertions.GroupDescriptions.Clear();
            FilteredTestSteps.GroupDescriptions.Clear();
            FilteredTestAssets.SortDescriptions.Clear();
            FilteredTestAssertions.SortDescriptions.Clear();
            FilteredTestSteps.SortDescriptions.Clear();

            // For Categorically, items are grouped and sorted by category name, and Name becomes
            // the secondary key. For example, B in category X and A in category Y show as X: B,
            // then Y: A, while any other kind gives A, B.
            if (sortKind == SortKind.Categorically)
            {
                FilteredTestAssets.GroupDescriptions.Add(new PropertyGroupDescription("TestCategory.Name"));
                FilteredTestAssertions.GroupDescriptions.Add(new PropertyGroupDescription("TestCategory.Name"));
                FilteredTestSteps.GroupDescriptions.Add(new PropertyGroupDescription("TestCategory.Name"));

                FilteredTestAssets.SortDescriptions.Add(new SortDescription("TestCategory.Name", ListSortDirection.Ascending));
                FilteredTestAssertions.SortDescriptions.Add(new SortDescription("TestCategory.Name", ListSortDirection.Ascending));
                FilteredTestSteps.SortDescriptions.Add(new SortDescription("TestCategory.Name", ListSortDirection.Ascending));
            }

            // Name is added after any category key, so it is always the last (or only) sort level.
            FilteredTestAssets.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
            FilteredTestAssertions.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
            FilteredTestSteps.SortDescriptions.Add(new SortDescription("Name", ListSortDirection.Ascending));
        }

        private void OnToolboxDoubleClick()
        {
            OnAddSelectedItem();
        }

        public RelayCommand AddItemCommand { get; private set; }

        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                // The equality guard stops bindings from receiving a notification when the value
                // has not changed.
                if (_isBusy == value) { return; }

                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }

        public MessageMenuItem SelectedAssertion
        {
            get { return _selectedAssertion; }
            set
            {
                if (_selectedAssertion == value) { return; }

                _selectedAssertion = value;
                RaisePropertyChanged("SelectedAssertion");
            }
        }

        public MessageMenuItem SelectedAsset
        {
            get { return _selectedAsset; }
            set
            {
                if (_selectedAsset == value) { return; }

                _selectedAsset = value;
                RaisePropertyChanged("SelectedAsset");
            }
        }

        public string SelectedGroupName
        {
            get { return _selectedGroupName; }
            set
            {
                if (_selectedGroupName == value) { return; }

                _selectedGroupName = value;
                RaisePropertyChanged("SelectedGroupName");
                // All four dependent area flags are re-raised so bindings re-read them whenever
                // the group name changes.
                RaisePropertyChanged(ActionsSelectedPropertyName);
                RaisePropertyChanged(AssertionsSelectedPropertyName);
                RaisePropertyChanged(AssetsSelectedPropertyName);
                RaisePropertyChanged(NoTypeSelectedPropertyName);
            }
        }

        public MessageMenuItem SelectedTestStep
        {
            get { return _selectedTestStep; }
            set
            {
                if (SelectedTestStep == value) { return; }

                _selectedTestStep = value;
                RaisePropertyChanged("SelectedTestStep");
            }
        }

        public ObservableCollection<MessageMenuItem> TestAssertions { get; private set; }

        public ObservableCollection<MessageMenuItem> TestAssets { get; private set; }

        public ObservableCollection<MessageMenuItem> TestSteps { get; private set; }

        /// <summary>
        /// Source is assigned only after InitializeElementCollections has filled the collections,
        /// so until LoadAssets succeeds these views have no source.
        /// </summary>
        public CollectionViewSource FilteredTestAssertions { get; set; }

        public CollectionViewSource FilteredTestAssets { get; set; }

        public CollectionViewSource FilteredTestSteps { get; set; }

        public bool ActionsSelected
        {
            // Each of these three flags asks AreaHelper whether the current group name belongs to
            // its area.
            get { return AreaHelper.IsActionArea(SelectedGroupName); }
        }

        public bool AssertionsSelected
        {
            get { return AreaHelper.IsAssertionArea(SelectedGroupName); }
        }

        public bool AssetsSelected
        {
            get { return AreaHelper.IsAssetArea(SelectedGroupName); }
        }

        public bool NoTypeSelected
        {
            // True only when none of the three area checks match the current group name.
            get { return !ActionsSelected && !AssertionsSelected && !AssetsSelected; }
        }

        private void OnSetSelectedGroupName(GroupSelectedChangedMessage groupNameMessage)
        {
            SelectedGroupName = groupNameMessage.GroupName;
        }

        /// <summary>
        /// Areas are tried in order: assertions, then assets, then actions, and the first area that
        /// matches and has a non-null selection wins. If an area matches but nothing is selected,
        /// NoTypeSelected is false, so control reaches the final branch and reports "No item
        /// selected".
        /// </summary>
        private void OnAddSelectedItem()
        {
            if (AssertionsSelected && SelectedAssertion != null)
            {
                SelectedAssertion.ClickAction.Invoke();
            }
            else if (AssetsSelected && SelectedAsset != null)
            {
                SelectedAsset.ClickAction.Invoke();
            }
            else if (ActionsSelected && SelectedTestStep != null)
            {
                SelectedTestStep.ClickAction.Invoke();
            }
            else if (NoTypeSelected)
            {
                DialogProvider.ShowError("No area selected", "Please select a test area, and then an item to add before clicking 'Add'.");
            }
            else
            {
                DialogProvider.ShowError("No item selected", "Please select an item to add before clicking 'Add'.");
            }
        }

        /// <summary>
        /// This must be called on the UI thread, because FromCurrentSynchronizationContext captures
        /// the current context. The continuation then runs there, so the bound
        /// ObservableCollections are changed on the UI thread.
        /// </summary>
        internal void LoadAssets()
        {
            IsBusy = true;
            var uiThreadScheduler = TaskScheduler.FromCurrentSynchronizationContext();

            Task.Factory
                .StartNew(ElementManager.Initialize)
                .ContinueWith(t =>
                                  {
                                      // On failure only the busy flag is cleared, and the
                                      // collections keep whatever they held before.
                                      if (t.IsFaulted || !t.IsCompleted)
                                      {
                                          IsBusy = false;
                                      }
                                      else
                                      {
                                          InitializeElementCollections();
                                      }
                                  }, uiThreadScheduler);
        }

        /// <summary>
        /// Each list is built from its ElementManager source plus every test-modifier wizard, then
        /// ordered by Name. For example, assertions Equals and Count plus a modifier wizard Loop
        /// give Count, Equals, Loop. Each such wizard therefore appears in all three lists, with a
        /// separate MessageMenuItem for each list.
        /// </summary>
        private void InitializeElementCollections()
        {
            // Clearing happens outside the try, so if building throws partway, the lists can be
            // left partly filled.
            TestAssets.Clear();
            TestAssertions.Clear();
            TestSteps.Clear();

            try
            {
                ElementManager.Assertions
                    .Select(x => new MessageMenuItem(x))
                    .Concat(ElementManager.TestSuiteWizards.Where(x => x.WizardType.IsTestModifier()).Select(x => new MessageMenuItem(x)))
                    .OrderBy(x => x.Name)
                    .Each(TestAssertions.Add);

                ElementManager.Assets
                    .Select(x => new MessageMenuItem(x))
                    .Concat(ElementManager.TestSuiteWizards.Where(x => x.WizardType.IsTestModifier()).Select(x => new MessageMenuItem(x)))
                    .OrderBy(x => x.Name)
                    .Each(TestAssets.Add);

                ElementManager.TestSteps
                    .Select(x => new MessageMenuItem(x))
                    .Concat(ElementManager.TestSuiteWizards.Where(x => x.WizardType.IsTestModifier()).Select(x => new MessageMenuItem(x)))
                    .OrderBy(x => x.Name)
                    .Each(TestSteps.Add);

                FilteredTestAssertions.Source = TestAssertions;
                FilteredTestAssets.Source = TestAssets;
                FilteredTestSteps.Source = TestSteps;
            }
            finally
            {
                // The finally block clears the busy flag even when building a list throws; the
                // exception still propagates out of the continuation task.
                IsBusy = false;
            }
        }

        #endregion Properties
    }
}
