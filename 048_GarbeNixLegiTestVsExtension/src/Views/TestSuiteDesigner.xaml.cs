/*
 * Code-behind for a WPF test suite designer that shows a tree of the suite, its groups and tests
 * next to panel bars of list boxes holding steps, assertions and assets. It creates a view model,
 * listens on the MVVM Light messenger (mostly keyed by the view model's InstanceId) for selection,
 * editor and run requests, and passes them on as its own public events. Selection stays in one
 * list box at a time through _selectedItems and the _processingSelectionChanges guard, and each
 * change is reported through InstantiableComponentSelectionChanged. Context menus are filled from
 * ElementManager factories after a background initialization. Clipboard, delete, enable/disable,
 * rename and panel-sizing handlers act on the list box or tree items the user targeted.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Media;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.VisualStudio.PlatformUI;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Events;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Messages;
using GarbeNix.LegiTest.Core.Refactoring;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.VsExtension.Converters;
using GarbeNix.LegiTest.VsExtension.Helper;
using GarbeNix.LegiTest.VsExtension.Messages;
using GarbeNix.LegiTest.VsExtension.ViewModels;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using Telerik.Windows;
using Telerik.Windows.Controls;
using Test = GarbeNix.LegiTest.Core.Schema.Test;
using static GarbeNix.LegiTest.VsExtension.Resources;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Markup;
using System.Xml;
using System.Xml.Linq;
using ListBox = Telerik.Windows.Controls.RadListBox;
using ContextMenu = Telerik.Windows.Controls.RadContextMenu;
using MenuItem = Telerik.Windows.Controls.RadMenuItem;
using Clipboard = System.Windows.Clipboard;
using Control = System.Windows.Controls.Control;
using MouseEventArgs = System.Windows.Input.MouseEventArgs;
using System.Threading.Tasks;
using Point = System.Windows.Point;
using TaskScheduler = System.Threading.Tasks.TaskScheduler;
using Application = System.Windows.Application;
using MenuSeparator = Telerik.Windows.Controls.RadMenuSeparatorItem;
using SystemColors = System.Windows.SystemColors;
using Popup = System.Windows.Controls.Primitives.Popup;
using ScrollBar = System.Windows.Controls.Primitives.ScrollBar;
using ItemsControlSelector = Telerik.Windows.Controls.Primitives.ItemsControlSelector;

namespace GarbeNix.LegiTest.VsExtension.Views
{
    /// <summary>
    /// Interaction logic for TestSuiteDesigner.xaml
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
        Justification = "Is view for the test suite designer, necessarily complex")]
    [ComVisible(false)]
    [ExcludeFromCodeCoverage]
    public partial class TestSuiteDesigner
    {
        /// <summary>
        /// The view model is both the DataContext and the source of the current suite, selected
        /// item and commands that the handlers below use.
        /// </summary>
        private readonly TestSuiteDesignerViewModel _viewModel;
        /// <summary>
        /// Holds the tree container from the first of two clicks in TreeViewItemClick, or the item
        /// under the tree's context menu while that menu is open. A second click on the same
        /// container starts renaming. Both uses share this field, so closing the context menu also
        /// resets click tracking.
        /// </summary>
        private RadTreeViewItem _lastContainer;
        /// <summary>
        /// List element hit by the first click in ListBoxItemClick; null means the next click
        /// counts as a first click again.
        /// </summary>
        private FrameworkElement _lastItem;
        /// <summary>
        /// Component whose EditingName was turned on by a second click, kept so CancelLabelEdit can
        /// switch renaming off when a context menu opens.
        /// </summary>
        private INamedComponent _lastEditedItem;
        /// <summary>
        /// Set while ProcessSelectionChange clears the other list boxes, so the SelectionChanged
        /// events those clears raise are ignored instead of recursing.
        /// </summary>
        private bool _processingSelectionChanges;
        /// <summary>
        /// Becomes true in OnLoaded; UpdatePanelLayout does nothing before then because it relies
        /// on measured heights.
        /// </summary>
        private bool _loadComplete;
        private readonly IExtendedDialogProvider _dialogProvider;
        /// <summary>
        /// Currently selected components, each paired with the list box it is selected in. Every
        /// pair comes from one list box at a time, and the whole set is reported as removed on the
        /// next selection change.
        /// </summary>
        private readonly List<Tuple<ListBox, IInstantiableComponent>> _selectedItems = new List<Tuple<ListBox, IInstantiableComponent>>();

        public TestSuiteDesigner()
        {
            // MVVM Light's DispatcherHelper captures the current thread's dispatcher, so the
            // constructor has to run on the UI thread before anything marshals through it.
            GalaSoft.MvvmLight.Threading.DispatcherHelper.Initialize();

            InitializeComponent();
            Loaded += OnLoaded;
            _dialogProvider = VsDialogProviderFactory.CreateDialogProvider(this, TestSuiteDesigner_TestSuiteDesigner_LegiTest);
            // The same dialog provider is shared by the view model, the data-driven control and
            // the delete and paste handlers here.
            DataContext = _viewModel = new TestSuiteDesignerViewModel(_dialogProvider, new DispatcherWrapper(Dispatcher));
            DataDrivenDataControl.CreateViewModel(new DispatcherWrapper(Dispatcher), _dialogProvider);

            // Changing the selected tree item changes which panel bars are shown, so their heights
            // are recomputed.
            _viewModel.SelectedTreeItemChanged += (sender, args) =>
            {
                UpdatePanelLayout();
            };

            // Messages sent with this view model's InstanceId as token reach only this designer.
            // Showing the editor pane re-reports the current item with ForceShow and an empty
            // removed list.
            Messenger.Default.Register<ShowEditorPaneMessage>(this, _viewModel.InstanceId, false,
                x => RaiseInstantiableComponentSelectionChanged(new InstantiableComponentSelectionChangedEventArgs(_viewModel.TestSuite, new[] { _viewModel.SelectedItem }, new List<IInstantiableComponent>()) { ForceShow = true }));

            // Run requests are accepted both without a token and with this instance's token; both
            // paths raise RunTestSuiteTests with the current suite.
            Messenger.Default.Register<RunTestSuiteTestsMessage>(this, false, OnRunTestSuiteTests);
            Messenger.Default.Register<RunTestSuiteTestsMessage>(this, _viewModel.InstanceId, false, OnRunTestSuiteTests);

            Messenger.Default.Register<SelectTestObjectMessage>(this, _viewModel.InstanceId, false,
            x => SelectTestObject(x.TestObject));

            Messenger.Default.Register<SetDesignerSelectionsMessage>(this, _viewModel.InstanceId, OnSetDesignerSelectionsMessagePosted);
        }
        
        /// <summary>
        /// Applies a selection pushed from elsewhere. An optional container is selected in the
        /// tree. Then either an element is selected inside it or, when no element is given, every
        /// step, assertion and asset list box has its selection cleared.
        /// </summary>
        private void OnSetDesignerSelectionsMessagePosted(SetDesignerSelectionsMessage message)
        {
            if (message == null)
            {
                return;
            }

            if (message.Container != null)
            {
                // The tree selection is cleared first so the container ends up as the only
                // selected tree item.
                TestSuiteTreeView.SelectedItems.Clear();
                SelectTestObject(message.Container);
            }

            // The clear covers all eleven element list boxes across the test, group and suite
            // views, and it returns without raising a selection event.
            if (message.TestObject == null)
            {
                SelectedTestAssertionsListBox.SelectedItems.Clear();
                SelectedTestInitializationListBox.SelectedItems.Clear();
                ExecutionTrackItemsListBox.SelectedItems.Clear();
                SelectedTestTeardownStepsListBox.SelectedItems.Clear();
                TestAssetsListBox.SelectedItems.Clear();

                SelectedTestGroupInitializationListBox.SelectedItems.Clear();
                SelectedTestGroupTestInitializationStepsListBox.SelectedItems.Clear();
                SelectedTestGroupTestTeardownActionsListBox.SelectedItems.Clear();
                SelectedTestGroupGroupTeardownStepsListBox.SelectedItems.Clear();
                GroupAssetsListBox.SelectedItems.Clear();

                SuiteAssetsListBox.SelectedItems.Clear();

                return;
            }

            // The area and list box are chosen first; the event below then reports the view
            // model's SelectedItem with ForceShow so the editor pane is shown.
            SelectAreaAndElement(message.Container, message.TestObject);
            
            RaiseInstantiableComponentSelectionChanged(new InstantiableComponentSelectionChangedEventArgs(_viewModel.TestSuite, new[] { _viewModel.SelectedItem }, new List<IInstantiableComponent>()) { ForceShow = true });
        }

        /// <summary>
        /// Finds which section of the container holds testObject by comparing UniqueId values. It
        /// sets the view model's SelectedArea (and ExecutionTrackIndex for tracks) to show that
        /// section, and makes testObject the only selection in that section's list box. If the type
        /// cast fails or no section holds the id, nothing is selected. Example: an action found in
        /// the third execution track of a test sets SelectedArea to "Steps", ExecutionTrackIndex to
        /// 2, and selects it in ExecutionTrackItemsListBox.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not overly complex")]
        private void SelectAreaAndElement(ITestObject container, ITestObject testObject)
        {
            // Stays null when no section matches, which ends the method at the check below without
            // touching any selection.
            ListBox listbox = null;

            switch (container.TestObjectType)
            {                
                case TestObjectType.Test:

                    var test = container as ITest;

                    if (test == null)
                    {
                        return;
                    }

                    // Inside a test, the element's own type decides which collections are
                    // searched: assertions, actions (initialization, tracks, teardown) or assets.
                    switch (testObject.TestObjectType)
                    {
                        case TestObjectType.Assert:
                            {
                                if (test.Assertions.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                                {
                                    _viewModel.SelectedArea = "Assertions";                                    
                                    listbox = SelectedTestAssertionsListBox;
                                }
                            }
                            break;
                        case TestObjectType.Action:
                            {
                                if (test.InitializationSteps.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                                {
                                    _viewModel.SelectedArea = "TestInitialization";                                    
                                    listbox = SelectedTestInitializationListBox;
                                }
                                else
                                {
                                    // Tracks are searched in order and the loop stops at the first
                                    // track holding the id, so ExecutionTrackIndex points at that
                                    // track.
                                    for (int i = 0; i < test.ExecutionTracks.Count; i++)
                                    {
                                        if (test.ExecutionTracks[i].Steps.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                                        {
                                            _viewModel.SelectedArea = "Steps";
                                            _viewModel.ExecutionTrackIndex = i;
                                            listbox = ExecutionTrackItemsListBox;
                                            break;
                                        }
                                    }

                                    // This check runs after the track search, so an id found in
                                    // both a track and the teardown ends with the teardown area
                                    // selected.
                                    if (test.TeardownSteps.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                                    {
                                        _viewModel.SelectedArea = "TestTeardown";                                        
                                        listbox = SelectedTestTeardownStepsListBox;
                                    }
                                }
                            }
                            break;
                        case TestObjectType.Asset:
                            {
                                if (test.Assets.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                                {
                                    _viewModel.SelectedArea = "Assets";
                                    listbox = TestAssetsListBox;
                                }
                            }
                            break;
                    }
                    break;
                case TestObjectType.TestGroup:

                    var group = container as ITestGroup;
                    if (group == null)
                    {
                        return;
                    }

                    // Group sections are tested in this order and the first match wins.
                    if (group.GroupInitializationSteps.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                    {
                        _viewModel.SelectedArea = "GroupInitialization";                        
                        listbox = SelectedTestGroupInitializationListBox;
                    }
                    else if (group.TestInitializationSteps.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                    {
                        _viewModel.SelectedArea = "GroupLevelTestInitialization";                        
                        listbox = SelectedTestGroupTestInitializationStepsListBox;
                    }
                    else if (group.TestTeardownSteps.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                    {
                        _viewModel.SelectedArea = "GroupLevelTestTeardown";                        
                        listbox = SelectedTestGroupTestTeardownActionsListBox;
                    }
                    else if (group.GroupTeardownSteps.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                    {
                        _viewModel.SelectedArea = "GroupTeardown";
                        listbox = SelectedTestGroupGroupTeardownStepsListBox;
                    }
                    else if (group.Assets.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                    {
                        _viewModel.SelectedArea = "Assets";
                        listbox = GroupAssetsListBox;
                    }
                    break;
                case TestObjectType.TestSuite:

                    var suite = container as ITestSuite;
                    if (suite == null)
                    {
                        return;
                    }

                    // A suite only has assets to select; other element types leave listbox null.
                    if (suite.Assets.Select(x => x.UniqueId).Contains(testObject.UniqueId))
                    {
                        _viewModel.SelectedArea = "Assets";
                        listbox = SuiteAssetsListBox;
                    }
                    break;
            }
            
            if (listbox == null)
            {
                return;
            }

            // Clearing before adding makes testObject the single selected item.
            listbox.SelectedItems.Clear();
            listbox.SelectedItems.Add(testObject);
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // The handler detaches itself so the one-time setup below does not repeat if Loaded is
            // raised again.
            Loaded -= OnLoaded;
            _loadComplete = true;

            // Captured here on the UI thread so that the continuation building the menus runs back
            // on it, since WPF elements must be touched on their owning thread.
            var uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();
            // ElementManager.Initialize runs on a pool thread. If it faults or does not complete,
            // the continuation returns and the context menus keep only their static entries.
            Task.Factory.StartNew(() => ElementManager.Initialize()).ContinueWith(t =>
            {
                if (t.IsFaulted || !t.IsCompleted)
                {
                    return;
                }

                // Step lists get step factories plus test-modifier wizards, assertion lists get
                // assertion factories plus the same wizards, and asset lists get asset factories
                // only, as the overloads below show.
                CreateCategorizedMenuItems(SelectedTestGroupGroupTeardownStepsListBoxContextMenu, ElementManager.TestSteps);
                CreateCategorizedMenuItems(SelectedTestGroupInitializationListBoxContextMenu, ElementManager.TestSteps);
                CreateCategorizedMenuItems(SelectedTestGroupTestInitializationStepsListBoxContextMenu, ElementManager.TestSteps);
                CreateCategorizedMenuItems(SelectedTestGroupTestTeardownActionsListBoxContextMenu, ElementManager.TestSteps);
                CreateCategorizedMenuItems(SelectedTestInitializationListBoxContextMenu, ElementManager.TestSteps);
                CreateCategorizedMenuItems(SelectedTestTeardownStepsListBoxContextMenu, ElementManager.TestSteps);
                CreateCategorizedMenuItems(ExecutionTrackItemsListBoxContextMenu, ElementManager.TestSteps);
                CreateCategorizedMenuItems(SelectedTestAssertionsListBoxContextMenu, ElementManager.Assertions);
                CreateCategorizedMenuItems(SuiteAssetsListBoxContextMenu, ElementManager.Assets);
                CreateCategorizedMenuItems(GroupAssetsListBoxContextMenu, ElementManager.Assets);
                CreateCategorizedMenuItems(TestAssetsListBoxContextMenu, ElementManager.Assets);
            }, uiScheduler);

            // Runs immediately, without waiting for the element initialization above.
            UpdatePanelLayout();
        }
        
        /// <summary>
        /// The three typed overloads turn factories into MessageMenuItem entries; only the step and
        /// assertion overloads append the wizards whose WizardType passes IsTestModifier.
        /// </summary>
        private void CreateCategorizedMenuItems(ContextMenu menu, IEnumerable<IElementFactory<ITestAsset>> factories)
        {
            CreateCategorizedMenuItems(menu, factories.Select(x => new MessageMenuItem(x)));
        }

        private void CreateCategorizedMenuItems(ContextMenu menu, IEnumerable<IElementFactory<ITestStepAction>> factories)
        {
            CreateCategorizedMenuItems(menu, factories.Select(x => new MessageMenuItem(x))
                .Concat(ElementManager.TestSuiteWizards.Where(x => x.WizardType.IsTestModifier()).Select(x => new MessageMenuItem(x))));
        }

        private void CreateCategorizedMenuItems(ContextMenu menu, IEnumerable<IElementFactory<ITestAssertion>> factories)
        {
            CreateCategorizedMenuItems(menu, factories.Select(x => new MessageMenuItem(x))
                .Concat(ElementManager.TestSuiteWizards.Where(x => x.WizardType.IsTestModifier()).Select(x => new MessageMenuItem(x))));
        }

        /// <summary>
        /// Groups entries into one submenu per TestCategory name. Entries are sorted by Name before
        /// grouping, so each submenu is alphabetical, and submenus are appended in category-name
        /// order. Example: Beta (X), Alpha (Y), Gamma (X) gives submenu X with Beta and Gamma, then
        /// submenu Y with Alpha.
        /// </summary>
        private void CreateCategorizedMenuItems(ContextMenu menu, IEnumerable<MessageMenuItem> menuItems)
        {
            // Context Menu does not have a template applied until loaded

            if (!menu.IsLoaded)
            {
                // Hooked or called before the categories are added; either way the Paste entry and
                // separator go in at index 0, so they stay above the categories.
                menu.Loaded += MenuItemLoaded;
            }
            else
            {
                MenuItemLoaded(menu);
            }

            var categoryMenus = new Dictionary<string, MenuItem>();
            foreach (var menuItem in menuItems.OrderBy(x => x.Name))
            {
                MenuItem categoryMenu;
                var key = menuItem.TestCategory.Name;

                if (!categoryMenus.TryGetValue(key, out categoryMenu))
                {
                    // Created the first time a category name appears, then reused for later
                    // entries with that name.
                    categoryMenus[key] = categoryMenu = new MenuItem {Header = key};
                }                

                categoryMenu.Items.Add(CreateMenuItem(menuItem));
            }

            // sort the categories
            categoryMenus.OrderBy(x => x.Key).Each(x => menu.Items.Add(x.Value));
        }

        /// <summary>
        /// One-shot Loaded handler: it unhooks itself so the Paste entry is inserted only once per
        /// menu.
        /// </summary>
        private void MenuItemLoaded(object sender, RoutedEventArgs e)
        {
            var menu = sender as ContextMenu;
            if (menu != null)
            {
                menu.Loaded -= MenuItemLoaded;
                MenuItemLoaded(menu);
            }
        }
        
        /// <summary>
        /// Adds a Paste entry, followed by a separator, at the top of a context menu that belongs
        /// to a list box; menus with no list box found get none. The entry's enabled state is set
        /// from the clipboard now and refreshed each time the menu starts opening.
        /// </summary>
        private void MenuItemLoaded(ContextMenu control)
        {
            var listBox = FindListBoxForVisual(control);
            if (listBox != null)
            {
                var menuItem = new MenuItem { Header = TestSuiteDesigner_CreateCategorizedMenuItems_Paste, InputGestureText = TestSuiteDesigner_MenuItemLoaded_Ctrl_V };
                menuItem.Click += (sender, args) => Paste(listBox);
                menuItem.IsEnabled = GetPasteData() != null;
                control.Opening += (sender, args) => EnablePasteMenuItem(menuItem);
                // Inserting the separator first and the Paste item second, both at index 0, leaves
                // Paste first with the separator directly under it.
                control.Items.Insert(0, new MenuSeparator());
                control.Items.Insert(0, menuItem);
            }
        }

        /// <summary>
        /// Enabled only when the clipboard holds a string in the ClipboardData format that parses
        /// as XML.
        /// </summary>
        private static void EnablePasteMenuItem(System.Windows.UIElement menuItem)
        {
            menuItem.IsEnabled = GetPasteData() != null;
        }

        /// <summary>
        /// The category name goes into Tag, which RadContextMenu_OnOpened compares with
        /// "AppliesToMultipleItems" when deciding whether the entry stays enabled for a multiple
        /// selection.
        /// </summary>
        private static MenuItem CreateMenuItem(MessageMenuItem messageMenuItem)
        {
            var menuItem = new MenuItem {Header = messageMenuItem.Name, Tag = messageMenuItem.TestCategory.Name};
            menuItem.Click += (sender, args) => messageMenuItem.ClickAction();
            return menuItem;
        }

        /// <summary>
        /// Raises an event when the run button is clicked with a collection 
        /// of servers that can be used to run the tests in a session.
        /// </summary>
        public event EventHandler<RunTestSuiteTestsEventArgs> RunTestSuiteTests;

        /// <summary>
        /// Fires the <see cref="InstantiableComponentSelectionChanged"/> event.
        /// </summary>
        public event EventHandler<InstantiableComponentSelectionChangedEventArgs> InstantiableComponentSelectionChanged;

        /// <summary>
        /// Fires the <see cref="TestSuiteChanged"/> event.
        /// </summary>
        public event EventHandler<EventArgs> TestSuiteChanged;

        /// <summary>
        /// Attaches a suite to the designer and its dependents: the view model, the data-driven
        /// data control and the ElementPathConverter resource. A null suite throws before anything
        /// changes.
        /// </summary>
        public void AssignTestSuite(ITestSuite testSuite, string testSuiteFilepath)
        {
            if (testSuite == null)
            {
                throw new ArgumentNullException("testSuite");
            }

            // Disconnect last assigned test suite updated delegate
            if (_viewModel.TestSuite != null)
            {
                // Unhooking the previous suite keeps its dirty notifications from raising
                // TestSuiteChanged for a suite that is no longer shown.
                _viewModel.TestSuite.IsDirtyChanged -= TestSuiteIsDirtyChanged;
            }

            _viewModel.TestSuite = testSuite;
            _viewModel.TestSuite.IsDirtyChanged += TestSuiteIsDirtyChanged;
            _viewModel.TestSuiteFilepath = testSuiteFilepath;
            DataDrivenDataControl.TargetSuite = testSuite;

            // WPF's FindResource throws when the key is absent; the as cast only skips the
            // assignment when the resource has another type.
            var placeholderConverter = FindResource("ElementPathConverter") as ParameterMappingConverter;
            if (placeholderConverter != null)
            {
                placeholderConverter.TestSuite = testSuite;
            }
        }

        /// <summary>
        /// Only the stored path changes; the assigned suite stays as it is.
        /// </summary>
        public void NotifyFileNameChanged(string newFileName)
        {
            _viewModel.TestSuiteFilepath = newFileName;
        }
        
        /// <summary>
        /// Gets the associated test suite to the view.
        /// </summary>
        /// <value>
        /// The <see cref="ITestSuite"/> assigned the window.
        /// </value>
        public ITestSuite TestSuite
        {
            get { return _viewModel.TestSuite; }
        }

        /// <summary>
        /// MVVM Light's Unregister&lt;T&gt;(recipient) drops every registration of that message
        /// type for this recipient, with or without a token, so each of the constructor's
        /// registrations is removed.
        /// </summary>
        public void UnregisterEverything()
        {
            Messenger.Default.Unregister<ShowEditorPaneMessage>(this);
            Messenger.Default.Unregister<RunTestSuiteTestsMessage>(this);
            Messenger.Default.Unregister<SelectTestObjectMessage>(this);
            Messenger.Default.Unregister<SetDesignerSelectionsMessage>(this);
        }

        /// <summary>
        /// Occurs when the selected instantiable objects have changed.
        /// </summary>
        private void OnInstantiableComponentSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Ignores the events raised by ProcessSelectionChange's own clearing of other list
            // boxes.
            if (_processingSelectionChanges)
            {
                return;
            }

            var listBox = sender as ListBox;
            if (listBox == null)
            {
                return;
            }

            // Only newly added items are passed on; the removed list is built from _selectedItems
            // instead of e.RemovedItems.
            var added = e.AddedItems.OfType<IInstantiableComponent>().ToList();

            ProcessSelectionChange(listBox, added);
        }

        /// <summary>
        /// Makes the source list the only list box with a selection, raises the selection-changed
        /// event, and updates _selectedItems and the view model's SelectedItem. A null sourceList,
        /// from a click on empty space, clears every tracked list box and leaves nothing selected.
        /// </summary>
        private void ProcessSelectionChange(ListBox sourceList, IList<IInstantiableComponent> added)
        {
            _processingSelectionChanges = true;

            // The filter compares each box with sourceList, so a null source matches none of them
            // and every tracked list box is cleared.
            foreach (var listBox in _selectedItems.Select(x => x.Item1).Where(x => x != null).Distinct()
                .Where(listBox => listBox != sourceList))
            {
                listBox.SelectedItems.Clear();
            }

            _processingSelectionChanges = false;

            // Every previously tracked item counts as removed, including ones still selected in
            // the source list.
            var removed = _selectedItems.Select(x => x.Item2).ToList();

            RaiseInstantiableComponentSelectionChanged(new InstantiableComponentSelectionChangedEventArgs(_viewModel.TestSuite, added, removed));

            // Removed entries are reported above and then taken out of the list, which keeps only
            // the items still selected in the source list, so that list is cleared when another
            // list is used.
            _selectedItems.Clear();
            // With a source list, the current selection is read back from it, which covers
            // multi-selection. With no source list, the added items (empty for a background click)
            // are used.
            _selectedItems.AddRange((sourceList?.SelectedItems.OfType<IInstantiableComponent>() ?? added).Select(x => new Tuple<ListBox, IInstantiableComponent>(sourceList, x)));        

            // A newly added item wins; when an item was only deselected, the last item still
            // selected becomes current. Example: with A and B selected and A ctrl-clicked away,
            // added is empty and SelectedItem becomes B.
            _viewModel.SelectedItem = added.FirstOrDefault() ??
                sourceList?.SelectedItems.OfType<IInstantiableComponent>().LastOrDefault();
        }
        
        /// <summary>
        /// Occurs when the Editor pane should be displayed.
        /// </summary>
        private void OnRadListBoxItemMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {            
            // A double-click while a selected item is being renamed stays in the rename box
            // instead of opening the step editor.
            if (_selectedItems.Select(x => x.Item2).OfType<INamedComponent>().Any(x => x.EditingName))
            {
                return;
            }
            _viewModel.ShowStepEditorCommand.Execute(null);
        }

        /// <summary>
        /// Messenger callback; nothing from the message is used, and the current suite is sent
        /// instead.
        /// </summary>
        private void OnRunTestSuiteTests(RunTestSuiteTestsMessage message)
        {
            OnRunTestSuiteTests(new RunTestSuiteTestsEventArgs(_viewModel.TestSuite));
        }

        /// <summary>Raises the <see cref="RunTestSuiteTests"/> event.</summary>
        /// <param name="e">An <see cref="RunTestSuiteTestsEventArgs"/> that contains the event data.</param>
        protected virtual void OnRunTestSuiteTests(RunTestSuiteTestsEventArgs e)
        {
            RunTestSuiteTests.Raise(this, e);
        }

        /// <summary>Raises the <see cref="TestSuiteChanged"/> event.</summary>
        protected virtual void OnTestSuiteUpdated()
        {
            TestSuiteChanged.Raise(this);
        }
        
        /// <summary>Raises the <see cref="InstantiableComponentSelectionChanged"/> event.</summary>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", 
            Justification = "Event raising method")]
        protected virtual void RaiseInstantiableComponentSelectionChanged(InstantiableComponentSelectionChangedEventArgs e)
        {
            // Null arguments are dropped instead of being raised.
            if (e != null)
            {
                InstantiableComponentSelectionChanged.Raise(this, e);
            }
        }

        /// <summary>
        /// Sets the small scroll step of the vertical scroll bar.
        /// </summary>
        private void ScrollViewerLoaded(object sender, RoutedEventArgs e)
        {
            // Looks up the PART_VerticalScrollBar template part; viewers without a template or
            // without that part are left as they are.
            var viewer = sender as ScrollViewer;
            var verticalScrollVar = viewer?.Template.FindName("PART_VerticalScrollBar", viewer) as ScrollBar;
            if (verticalScrollVar == null) 
                return;
            // SmallChange is in device-independent units, so each line step of the scroll bar
            // moves 5 units.
            verticalScrollVar.SmallChange = 5;
        }

        /// <summary>
        /// Selects the specified object in the <see cref="TestSuiteTreeView"/>.
        /// </summary>
        /// <param name="testObject">
        /// The <see cref="ITestObject"/> to be selected in the <see cref="TestSuiteTreeView"/>.
        /// </param>
        private void SelectTestObject(ITestObject testObject)
        {
            if (testObject == null)
            {
                throw new ArgumentNullException("testObject");
            }

            TestSuiteTreeView.SetValue(RadTreeView.SelectedItemProperty, testObject);
            TestSuiteTreeView.SetValue(RadTreeView.SelectedItemProperty, testObject);
        }

        #region Event Handlers

        /// <summary>
        /// Reacts only when the suite becomes dirty; a change back to clean raises nothing and
        /// leaves IsGeneratedCodeOutOfDate set.
        /// </summary>
        private void TestSuiteIsDirtyChanged(object sender, EventArgs e)
        {
            if (_viewModel.TestSuite != null && _viewModel.TestSuite.IsDirty)
            {
                OnTestSuiteUpdated();
                // IsDirty is true here, so the or-assignment always sets the flag to true; within
                // this class only SetGeneratedTestsOutOfDate can clear it.
                _viewModel.IsGeneratedCodeOutOfDate |= _viewModel.TestSuite.IsDirty;
            }
        }

        /// <summary>
        /// Only tree items whose data is a group or a test may be renamed; the suite root, anything
        /// else and a null item may not.
        /// </summary>
        private static bool CanEdit(RadTreeViewItem item)
        {
            if (item == null)
            {
                return false;
            }

            var itemDataAsGroup = item.Item as ITestGroup;
            var itemDataAsTest = item.Item as ITest;

            return itemDataAsGroup != null || itemDataAsTest != null;
        }

        private void ItemsTreeViewOnPreviewEditStarted(object sender,
            RadTreeViewItemEditedEventArgs e)
        {
            // Marking the preview event handled stops in-place editing from starting for items
            // that CanEdit rejects.
            if (!CanEdit(e.OriginalSource as RadTreeViewItem))
                e.Handled = true;
        }
        
        /// <summary>
        /// Occurs when a <see cref="RadListBoxItem"/> lost focus
        /// </summary>
        private void ListBoxItemLostFocus(object sender, RoutedEventArgs e)
        {
            // Ends renaming when focus leaves the item whose DataContext is the component being
            // renamed.
            var item = (e.OriginalSource as FrameworkElement)?.DataContext as INamedComponent;
            if (item != null)
            {
                item.EditingName = false;
            }
        }

        /// <summary>
        /// Occurs when the user clicks a <see cref="RadListBoxItem"/> twice.
        /// </summary>
        private void ListBoxItemClick(object sender, RoutedEventArgs e)
        {
            // Will only receive clicks from the text block because text boxes are always hidden until rename selected
            var originalSource = e.OriginalSource as FrameworkElement;

            if (originalSource == null)
            {
                return;
            }

            // A first click only records the element and forgets any earlier edited component.
            if (_lastItem == null)
            {
                _lastItem = originalSource;
                _lastEditedItem = null;
                return;
            }

            // A second click on the same element starts renaming and resets tracking, so a third
            // click counts as a first click again. Example: click A, then click B resets to null;
            // click B records B, and one more click on B turns on B's EditingName.
            if (_lastItem.Equals(originalSource))
            {
                var data = originalSource.DataContext as INamedComponent;
                if (data != null)
                {
                    data.EditingName = true;
                    _lastEditedItem = data;
                }

                _lastItem = null;
                return;
            }

            // A click on a different element only resets tracking. That element is not recorded,
            // so it needs two more clicks to be renamed.
            _lastItem = null;
        }

        /// <summary>
        /// Same two-click pattern as ListBoxItemClick, applied to tree containers and limited to
        /// the items CanEdit accepts.
        /// </summary>
        private void TreeViewItemClick(object sender, RoutedEventArgs e)
        {
            var viewItem = e.OriginalSource as RadTreeViewItem;
            if (viewItem == null)
            {
                return;
            }

            if (_lastContainer == null)
            {
                _lastContainer = viewItem;
                return;
            }

            if (_lastContainer.Equals(viewItem))
            {
                if (CanEdit( _lastContainer))
                {
                    _lastContainer.IsInEditMode = true;
                }

                _lastContainer = null;
                return;
            }

            _lastContainer = null;
        }

        /// <summary>
        /// Occurs when the visibility of a rename edit text box has changed
        /// </summary>
        private void TextBoxVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // When a rename box appears, its text is selected and focused so typing replaces the
            // name at once.
            var textBox = sender as TextBox;
            if (textBox != null && textBox.IsVisible)
            {
                textBox.SelectAll();
                textBox.Focus();
            }
        }
        
        private void ScrollViewer_OnMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Only clicks on the scroll viewer itself, not on items inside it, count as clicks on
            // empty space. Such a click clears every element selection through
            // ProcessSelectionChange with no source list.
            if (e != null && sender == e.OriginalSource)
            {
                ProcessSelectionChange(null, new List<IInstantiableComponent>());
                e.Handled = true;
            }
        }

        #endregion

        #region PubMethods

        public void SetGeneratedTestsOutOfDate(bool outOfDate)
        {
            _viewModel.IsGeneratedCodeOutOfDate = outOfDate;
        }

        #endregion

        /// <summary>
        /// Delete removes the selected tree items through the view model command, whose CanExecute
        /// decides whether deletion is allowed.
        /// </summary>
        private void TestSuiteTreeView_OnKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key != System.Windows.Input.Key.Delete)
                return;

            if (TestSuiteTreeView.SelectedItems == null || !TestSuiteTreeView.SelectedItems.Any())
                return;

            // ToList passes a separate list, so later changes to the tree's selection do not alter
            // the command argument.
            var tagetItems = TestSuiteTreeView.SelectedItems.ToList();
            if (_viewModel.DeleteTreeItemsCommand.CanExecute(tagetItems))
                _viewModel.DeleteTreeItemsCommand.Execute(tagetItems);
        }

        /// <summary>
        /// Builds a singular or plural confirmation and appends supplementalMessage only when it
        /// has visible text. It returns the Yes/No answer from a warning dialog. Example: itemCount
        /// 3 with no supplement formats AreYouSureYouWantToDeleteTheSelectedXXX with the Items
        /// label.
        /// </summary>
        private bool ConfirmDeleteSelectedTestSuiteTreeViewItems(int itemCount, string supplementalMessage)
        {
            string typeLabel = itemCount == 1 ? Item : Items;
            var message = string.IsNullOrWhiteSpace(supplementalMessage)
                ? string.Format(CultureInfo.CurrentCulture, AreYouSureYouWantToDeleteTheSelectedXXX, typeLabel)
                : string.Format(CultureInfo.CurrentCulture, AreYouSureYouWantToDeleteTheSelectedXXXSupplemental, typeLabel, supplementalMessage);

            return _dialogProvider.ShowYesNo(DialogType.Warning, message, string.Empty);
        }

        /// <summary>
        /// Same deletion path as the Delete key, reached from the tree's context menu.
        /// </summary>
        private void DeleteContextMenuItem_Clicked(object sender, RadRoutedEventArgs e)
        {
            if (TestSuiteTreeView?.SelectedItems == null || _viewModel == null)
                return;

            var tagetItems = TestSuiteTreeView.SelectedItems.ToList();
            if (!tagetItems.Any())
                return;

            if (_viewModel.DeleteTreeItemsCommand.CanExecute(tagetItems))
                _viewModel.DeleteTreeItemsCommand.Execute(tagetItems);
        }

        /// <summary>
        /// The tree context menu is meant for the suite root, a group or a test; for any other
        /// item, or no item, the Opening event is marked handled.
        /// </summary>
        private void TestSuiteTreeViewContextMenu_OnOpening(object sender, RadRoutedEventArgs e)
        {
            var clickedElemenet = (FrameworkElement)TestSuiteTreeViewContextMenu.GetClickedElement<RadTreeViewItem>();

            var rootDataContext = clickedElemenet?.DataContext is ITestSuite;
            var itemDataAsGroup = clickedElemenet?.DataContext is ITestGroup;

            if (!(clickedElemenet?.DataContext is ITest) && !itemDataAsGroup && !rootDataContext)
                e.Handled = true;
        }

        private void TestSuiteTreeViewContextMenu_OnOpened(object sender, RoutedEventArgs e)
        {
            if (e == null)
                return;

            // The clicked container is kept so RenameContextMenuItem_Clicked can put it into edit
            // mode.
            _lastContainer = TestSuiteTreeViewContextMenu.GetClickedElement<RadTreeViewItem>();

            var testSuite = _lastContainer?.DataContext as ITestSuite;
            // Rename and Delete are disabled for the suite root and enabled for other containers.
            RenameContextMenuItem.IsEnabled = DeleteContextMenuItem.IsEnabled = testSuite == null;
        }

        private void RenameContextMenuItem_Clicked(object sender, RadRoutedEventArgs e)
        {
            var treeSelected = _lastContainer?.DataContext as ITestObject;
            if (treeSelected == null || treeSelected is ITestSuite)
                return;

            // Selecting the object first makes the renamed item the tree's selection.
            SelectTestObject(treeSelected);
            _lastContainer.IsInEditMode = true;
        }

        private void TestSuiteTreeViewContextMenu_OnClosed(object sender, RoutedEventArgs e)
        {
            // Clears the container recorded when the menu opened. Because TreeViewItemClick uses
            // the same field, the next click on a tree item counts as a first click.
            _lastContainer = null;
        }

        /// <summary>
        /// Clears the selection of the panel bar control
        /// </summary>
        private void RadPanelBarSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Panel bars here are used only for expanding and collapsing, so any selection is
            // undone immediately.
            var target = sender as RadPanelBar;
            if (target != null)
            {
                target.SelectedItem = null;
            }
        }

        /// <summary>
        /// A right-click on an item outside the current selection makes that item the only
        /// selection, so the context menu acts on it. A right-click inside a multi-selection keeps
        /// the whole selection.
        /// </summary>
        private void TestSuiteTreeViewPreviewMouseRightButtonDown(object sender, MouseButtonEventArgs e)
        {
            var item = e.OriginalSource as DependencyObject;
            var treeViewItem = item?.ParentOfType<RadTreeViewItem>();

            if (treeViewItem != null)
            {
                var isSameContainerAlreadySelected = TestSuiteTreeView.SelectedItems.Any(x => TestSuiteTreeView.ContainerFromItemRecursive(x) == treeViewItem);

                if (isSameContainerAlreadySelected)
                {
                    return;
                }

                TestSuiteTreeView.SelectedItems.Clear();
                TestSuiteTreeView.SelectedItem = treeViewItem.DataContext;
                // The event is marked handled only after the selection has been replaced.
                e.Handled = true;
            }
        }

        private void RadTreeViewItem_OnExpanded(object sender, RadRoutedEventArgs e)
        {
            UpdatePanelLayout();
        }

        /// <summary>
        /// Recomputes panel heights in every panel bar; collapsed bars return at once inside
        /// UpdatePanelBarLayout.
        /// </summary>
        private void UpdatePanelLayout()
        {
            if (!_loadComplete) return;

            UpdatePanelBarLayout(SystemCoverageReportsPanelBar);
            UpdatePanelBarLayout(SystemCoveragePanelBar);
            UpdatePanelBarLayout(AnnotationsPanelBar);
            UpdatePanelBarLayout(DataDrivenPanelBar);
            UpdatePanelBarLayout(AnnotationTypesPanelBar);

            UpdatePanelBarLayout(SuitePanelBar);
            UpdatePanelBarLayout(GroupPanelBar);
            UpdatePanelBarLayout(TestPanelBar);
        }

        /// <summary>
        /// Attempts to provide a better expand collapse experience of panel bars within a dynamic layout.
        /// </summary>
        private void UpdatePanelBarLayout(ItemsControl panelBar)
        {
            // Only Collapsed is skipped; a Hidden bar still has its panels resized.
            if (panelBar.Visibility == Visibility.Collapsed)
            {
                return;
            }

            var expandedPanels = new List<FrameworkElement>();
            var collapsedPanels = new List<FrameworkElement>();

            // Hack: Escape the panel layout reset
            panelBar.Width = 1;
            panelBar.UpdateLayout();

            // Hack: Remove the fixed width that gets set in the layout pass above
            panelBar.Width = double.NaN;
            panelBar.UpdateLayout();

            double headerHeights = 0;

            // Panels count only when their first item is a FrameworkElement; for those, the header
            // height is added whether the panel is expanded or not.
            foreach (var panel in panelBar.Items.OfType<RadPanelBarItem>())
            {
                var trees = panel.Items.OfType<FrameworkElement>().FirstOrDefault();

                if (trees != null)
                {
                    var header = panel.Header as FrameworkElement;
                    var headerHeight = header?.ActualHeight ?? 0;
                    headerHeights += headerHeight;
                    if (panel.IsExpanded)
                    {
                        expandedPanels.Add(trees);
                    }
                    else
                    {
                        collapsedPanels.Add(trees);
                    }
                }
            }

            // Example: a designer grid 600 high, a header grid 40 high and three counted headers
            // of 30 leave 470; with two panels expanded, each gets 235 unless its MinHeight is
            // larger.
            headerHeights += ElementHeaderGrid.ActualHeight;
            var designerHeight = ElementDesignerGrid.ActualHeight - headerHeights;

            // Adjust the heights of all the expanded panel bars to equally share the space
            double equalHeight = designerHeight/expandedPanels.Count;

            // With no expanded panels the division gives infinity, but no element receives it. A
            // negative remaining height falls back to each panel's MinHeight.
            expandedPanels.Each(x => x.Height = Math.Max(equalHeight, x.MinHeight));
            // Collapsed panel contents get zero height so they take no space.
            collapsedPanels.Each(x => x.Height = 0);
        }

        private void RadTreeViewItem_OnCollapsed(object sender, RadRoutedEventArgs e)
        {
            UpdatePanelLayout();
        }

        private void ElementDesignerGrid_OnSizeChanged(object sender, SizeChangedEventArgs e)
        {
            // Layout is forced first so the ActualHeight values read in UpdatePanelBarLayout
            // reflect the new size.
            ElementDesignerGrid.UpdateLayout();
            UpdatePanelLayout();
        }

        /// <summary>
        /// When a list box's context menu opens, an entry stays enabled for a multiple selection
        /// only if its Tag is "AppliesToMultipleItems" (ignoring case). The result is always
        /// combined with the AttachedProperties IsEnabled flag. Only top-level entries are visited,
        /// so submenu contents keep their own state.
        /// </summary>
        private void RadContextMenu_OnOpened(object sender, RoutedEventArgs e)
        {
            var menu = e.Source as ContextMenu;

            if (menu != null)
            {
                var listBox = FindListBoxForVisual(menu);

                // undecided if multiple item options should apply if it has selected multiple items
                // as well as items that were multiple menu tagged
                bool singleItemsEnabled = true;

                // Without a list box, every entry is treated as applicable.
                if (listBox != null)
                {
                    singleItemsEnabled = listBox.SelectedItems.Count == 1;
                }

                menu.Items.OfType<MenuItem>().Each(item =>
                {
                    // implement logic to test whether the context menu should appear based on the 
                    // number of items that will be affected by its action.
                    var isEnabled = singleItemsEnabled || string.Equals(item.Tag as string, "AppliesToMultipleItems", StringComparison.OrdinalIgnoreCase);

                    item.IsEnabled = isEnabled && AttachedProperties.GetIsEnabled(item);
                });
            }

            // Opening any list context menu also ends a rename started by clicks.
            CancelLabelEdit();
        }

        /// <summary>
        /// If a first click is pending, its element's component leaves rename mode and both
        /// trackers reset. Otherwise, a component put into rename mode by a second click is
        /// switched back.
        /// </summary>
        private void CancelLabelEdit()
        {
            // return item to uneditable state from double click setting it directly into edit mode
            if (_lastItem != null)
            {
                var data = _lastItem.DataContext as Contracts.Core.INamedComponent;
                if (data != null)
                {
                    data.EditingName = false;
                }

                _lastEditedItem = null;
                _lastItem = null;
            }

            if (_lastEditedItem != null)
            {
                _lastEditedItem.EditingName = false;
            }
        }

        private void RadListBox_OnMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
        }

        private void ListBoxCut(object sender, ExecutedRoutedEventArgs e)
        {
            // false requests a cut and true a copy, matching CutCopyFromMenuItem; the source is
            // expected to be an ItemsControlSelector.
            ClipboardDataFactory.CreateData(e.Source as ItemsControlSelector, _viewModel.TestSuite, false);
        }

        private void ListBoxCopy(object sender, ExecutedRoutedEventArgs e)
        {
            ClipboardDataFactory.CreateData(e.Source as ItemsControlSelector, _viewModel.TestSuite, true);
        }

        private void ListBoxPaste(object sender, ExecutedRoutedEventArgs e)
        {
            var listBox = e.Source as ListBox;

            if (listBox == null)
            {
                return;
            }

            Paste(listBox);
        }

        /// <summary>
        /// Pastes clipboard XML into the given list. When nothing usable is on the clipboard, a
        /// system beep plays and nothing changes; otherwise ImportHandler imports the data and the
        /// suite is revalidated. Any exception during import is shown through the dialog provider
        /// instead of propagating.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", 
            Justification = "Is marshalled")]
        private void Paste(ItemsControl listbox)
        {
            var data = GetPasteData();
            if (data == null)
            {
                SystemSounds.Beep.Play();
                return;
            }

            try
            {
                ImportHandler.ImportFromClipboard(new ClipboardData(data), listbox, _viewModel.TestSuite, _dialogProvider);
                _viewModel.TestSuite.Revalidate();
            }
            catch (Exception exception)
            {
                _dialogProvider.ShowException(exception, TestSuiteDesigner_ListBoxPaste_pasting_data,true, typeof(TestSuiteDesigner).Assembly);
            }
        }

        /// <summary>
        /// Reads clipboard data stored under the ClipboardData type name. Missing data, non-string
        /// data and text that is not well-formed XML all yield null, which callers treat as nothing
        /// to paste.
        /// </summary>
        private static XElement GetPasteData()
        {
            var dataString = Clipboard.GetData(typeof(ClipboardData).Name) as string;

            if (dataString == null)
            {
                return null;
            }

            try
            {
                return XElement.Parse(dataString);
            }
            catch (XmlException)
            {
                return null;
            }
        }

        private void CutMenuItemClicked(object sender, RadRoutedEventArgs e)
        {
            // false marks the menu action as a cut.
            CutCopyFromMenuItem(e, false);
        }

        private void CopyMenuItemClicked(object sender, RadRoutedEventArgs e)
        {
            CutCopyFromMenuItem(e, true);
        }

        /// <summary>
        /// The menu item lives in a popup, so FindListBoxForVisual walks from it to the list box
        /// the menu belongs to.
        /// </summary>
        private void CutCopyFromMenuItem(RoutedEventArgs e, bool isForCopy)
        {
            ClipboardDataFactory.CreateData(FindListBoxForVisual(e.Source as Visual), _viewModel.TestSuite, isForCopy);
        }

        /// <summary>
        /// Resolves the list box an element belongs to in three steps. First it checks the element
        /// and its ancestors. Then, for content hosted in a popup such as a context menu, it
        /// searches from the popup's placement target recursively. Finally it walks up Parent or
        /// TemplatedParent links. It returns null when all three fail.
        /// </summary>
        private static ItemsControlSelector FindListBoxForVisual(Visual obj)
        {
            if (obj == null)
            {
                return null;
            }

            var listBox = obj.FindAncestorOrSelf<ListBox>();
            if (listBox != null)
            {
                return listBox;
            }

            var popup = obj.FindAncestor<Popup>();

            if (popup?.PlacementTarget != null)
            {
                return FindListBoxForVisual(popup.PlacementTarget);
            }

            var element = obj as FrameworkElement;
            return element?.FindAncestorOrSelf<FrameworkElement>(
                    x => x.Parent as FrameworkElement ?? x.TemplatedParent as FrameworkElement,
                    x => x is ListBox) as ItemsControlSelector;
        }

        /// <summary>
        /// Deletes the selected items of the list box the command came from. An empty selection
        /// does nothing, and a single item goes through the view model's DeleteStepCommand. Several
        /// items need confirmation and are then removed directly from the source list the box is
        /// bound to.
        /// </summary>
        private void DeleteSteps(object sender, ExecutedRoutedEventArgs e)
        {
            var listBox = FindListBoxForVisual(e.Source as Visual);
            if (listBox == null || listBox.SelectedItems.Count < 1)
            {
                return;
            }

            // If only one is selected, use the logic already in the view model
            // The code behind doesn't add much in this case and will keep the code congruent
            if (listBox.SelectedItems.Count == 1)
            {
                _viewModel.DeleteStepCommand.Execute(null);
                return;
            }

            // GetSourceList gives the bound collection, so items are removed from the data instead
            // of only from the list box's items.
            var itemsSource = listBox.GetSourceList();

            if (!ConfirmDeleteSelectedTestSuiteTreeViewItems(listBox.SelectedItems.Count, null))
                return;

            // The selection is copied before removal because removing items from the source can
            // change SelectedItems while it is being enumerated.
            var selectedItemsCopy = new List<object>(listBox.SelectedItems.OfType<object>());
            
            foreach (var item in selectedItemsCopy)
            {
                itemsSource.Remove(item);
            }
        }

        private void CanExecuteDeleteSteps(object sender, CanExecuteRoutedEventArgs e)
        {
            // Delete is always offered; DeleteSteps itself returns when nothing is selected.
            e.CanExecute = true;
        }

        private void EnableSelectedItems(object sender, RadRoutedEventArgs e)
        {
            var listBox = FindListBoxForVisual(e.OriginalSource as Visual);
            if (listBox == null)
            {
                return;
            }

            // Only the selected items change; their contents are not touched, unlike the tree
            // variants.
            listBox.SelectedItems.OfType<ITestObject>().Each(x => x.IsEnabled = true);
        }

        private void DisableSelectedItems(object sender, RadRoutedEventArgs e)
        {
            var listBox = FindListBoxForVisual(e.OriginalSource as Visual);
            if (listBox == null)
            {
                return;
            }

            listBox.SelectedItems.OfType<ITestObject>().Each(x => x.IsEnabled = false);
        }

        /// <summary>
        /// The tree is found through the menu item's RadContextMenu and its UIElement, and each
        /// selected group or test is updated recursively.
        /// </summary>
        private void EnableSelectedTreeItems(object sender, RadRoutedEventArgs e)
        {
            var menuItem = sender as MenuItem;
            var parentContextMenu = menuItem?.Menu as ContextMenu;
            var contextMenusTreeView = parentContextMenu?.UIElement as RadTreeView;

            if (contextMenusTreeView == null)
                return;

            contextMenusTreeView.SelectedItems.OfType<ITestObject>().Each(x => SetTestObjectEnabledState(x, true, true));
        }
        
        private void DisableSelectedTreeItems(object sender, RadRoutedEventArgs e)
        {
            var menuItem = sender as MenuItem;
            var parentContextMenu = menuItem?.Menu as ContextMenu;
            var contextMenusTreeView = parentContextMenu?.UIElement as RadTreeView;

            if (contextMenusTreeView == null)
                return;

            contextMenusTreeView.SelectedItems.OfType<ITestObject>().Each(x => SetTestObjectEnabledState(x, false, true));
        }

        /// <summary>
        /// Only groups and tests are handled; other object types, such as the suite, are left
        /// unchanged.
        /// </summary>
        private static void SetTestObjectEnabledState(ITestObject testObject, bool enabled, bool recursive)
        {
            if (testObject == null)
            {
                throw new ArgumentNullException("testObject");
            }

            switch (testObject.TestObjectType)
            {
                case TestObjectType.TestGroup:
                    SetTestGroupEnabledState(testObject as TestGroup, enabled, recursive);
                    break;
                case TestObjectType.Test:
                    SetTestEnabledState(testObject as Test, enabled);
                    break;
            }
        }

        /// <summary>
        /// Sets the flag on the group and on all its step and asset collections; when recursive is
        /// set, each test in Tests is updated too, along with its contents.
        /// </summary>
        private static void SetTestGroupEnabledState(ITestGroup group, bool enabled, bool recursive)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            group.IsEnabled = enabled;

            group.GroupInitializationSteps.Each(x => x.IsEnabled = enabled);
            group.TestInitializationSteps.Each(x => x.IsEnabled = enabled);
            group.TestTeardownSteps.Each(x => x.IsEnabled = enabled);
            group.GroupTeardownSteps.Each(x => x.IsEnabled = enabled);
            group.Assets.Each(x => x.IsEnabled = enabled);

            // Non-recursive calls come from SetTestEnabledState when it enables ancestors, so
            // sibling tests keep their state.
            if (!recursive)
                return;    

            group.Tests.Each(x => SetTestEnabledState(x, enabled));
        }

        private static void SetTestEnabledState(ITest test, bool enabled)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            test.IsEnabled = enabled;
            test.InitializationSteps.Each(x => x.IsEnabled = enabled);
            // Each track is updated along with its steps.
            test.ExecutionTracks.Each(x =>
            {
                x.Steps.Each(y => y.IsEnabled = enabled);
                x.IsEnabled = enabled;
            });
            test.Assertions.Each(x => x.IsEnabled = enabled);
            test.TeardownSteps.Each(x => x.IsEnabled = enabled);
            test.Assets.Each(x => x.IsEnabled = enabled);

            // Disabling stops here, and so does enabling when the parent is already enabled.
            // Otherwise the ancestors are enabled so the test is not left inside a disabled
            // container.
            if (!enabled || test.Parent.IsEnabled)
            {
                return;
            }

            ITestObject testObject = test;

            // Example: enabling test T in disabled group G under suite S enables G and G's steps
            // and assets but not G's other tests. The loop then reaches S, which the type switch
            // leaves unchanged, and stops because S has no parent.
            while (testObject?.Parent != null)
            {
                testObject = testObject.Parent;
                SetTestObjectEnabledState(testObject, true, false);
            }
        }

        /// <summary>
        /// Only menu items whose DataContext is an IQuickFixGroup act; the view model's
        /// BulkApplyQuickFixes applies that group.
        /// </summary>
        private void TestSuiteTreeViewContextMenu_OnItemClick(object sender, RadRoutedEventArgs e)
        {
            var menuItem = e.OriginalSource as RadMenuItem;

            var fixGroup = (menuItem)?.DataContext as IQuickFixGroup;
            if (fixGroup == null)
                return;

            _viewModel.BulkApplyQuickFixes(fixGroup);
        }
        
        private void TreeListViewLoaded(object sender, RoutedEventArgs e)
        {
            var view = sender as RadTreeListView;
            if (view == null)
            {
                return;
            }
            // Adds a ResizingAdorner to the tree list view's adorner layer on each load.
            AdornerLayer.GetAdornerLayer(view).Add(new ResizingAdorner(view));
        }
    }
}
