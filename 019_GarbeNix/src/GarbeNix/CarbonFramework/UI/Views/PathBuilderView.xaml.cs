/*
 * Hosts a path-building editor whose state lives in a PathBuilderViewModel taken from RootGrid's
 * DataContext. Outward-facing dependency properties are mirrored into private Vm-prefixed twins,
 * and those twins are bound to view-model properties, so values flow between the host and the view
 * model in both directions. Tree, grid and list events turn user picks into object selectors,
 * property filters and drag-and-drop text for a syntax editor that parses the path grammar.
 * Messages scoped to the view model's InstanceId carry results back for display. The constructor
 * must run theme, InitializeComponent, bindings, language and message registration in that order.
 */
using GalaSoft.MvvmLight.Messaging;
using ComparisonDocumentation;
using GarbeNix.CarbonFramework.ExpressionEval;
using GarbeNix.CarbonFramework.UI.Enums;
using GarbeNix.CarbonFramework.UI.IronyIntegration;
using GarbeNix.CarbonFramework.UI.Messages;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.CarbonFramework.UI.Wrappers;
using GarbeNix.UI.Dialog;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using Telerik.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Controls.Primitives;
using Telerik.Windows.Data;
using DataObject = System.Windows.DataObject;
using System.Windows.Input;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Sql.Dialog;
using DataFormats = System.Windows.DataFormats;
using DragDrop = System.Windows.DragDrop;
using DragDropEffects = System.Windows.DragDropEffects;
using SelectionMode = System.Windows.Controls.SelectionMode;
using TextBlock = System.Windows.Controls.TextBlock;
using TextExpressions = GarbeNix.CarbonFramework.UI.Properties.Strings;

namespace GarbeNix.CarbonFramework.UI.Views
{
    public partial class PathBuilderView
    {
        #region Constants

        /// <summary>
        /// Names passed to DependencyProperty.Register. AppliesToPropertyName and
        /// SelectedObjectTypesPropertyName are also reused as binding paths on the view model in
        /// BindDependencyObjects, so renaming either changes the view-model property bound as well.
        /// </summary>
        private const string AbsolutePathModePropertyName = "AbsolutePathMode";
        private const string AppliesToPropertyName = "AppliesTo";
        private const string LoadCarbonTreeFunctionPropertyName = "LoadCarbonTreeFunction";
        private const string PathPropertyName = "Path";
        private const string RootsAvailablePropertyName = "RootsAvailable";
        private const string SelectedObjectTypesPropertyName = "SelectedObjectTypes";
        private const string TypeSelectionModePropertyName = "TypeSelectionMode";
        private const string VmAppliesToPropertyName = "VmAppliesTo";
        private const string VmLoadCarbonTreeFunctionPropertyName = "VmLoadCarbonTreeFunction";
        private const string VmPathPropertyName = "VmPath";
        private const string VmSelectedObjectTypesPropertyName = "VmSelectedObjectTypes";

        #endregion

        #region Static Fields

        /// <summary>
        /// Has no Vm twin; each change is pushed straight into the view model by
        /// OnAbsolutePathModeChanged. The default false raises no callback, so the view model keeps
        /// its own initial value until the host sets one.
        /// </summary>
        public static readonly DependencyProperty AbsolutePathModeProperty = DependencyProperty.Register(
            AbsolutePathModePropertyName,
            typeof(bool),
            typeof(PathBuilderView),
            new PropertyMetadata(false, OnAbsolutePathModeChanged));

        /// <summary>
        /// Mirrored into VmAppliesToProperty, and VmAppliesToPropertyChanged copies the other way.
        /// The loop stops because setting a dependency property to the value it already holds
        /// raises no change callback.
        /// </summary>
        public static readonly DependencyProperty AppliesToProperty = DependencyProperty.Register(
            AppliesToPropertyName,
            typeof(Guid),
            typeof(PathBuilderView),
            new UIPropertyMetadata(default(Guid), OnAppliesToPropertyChanged));

        /// <summary>
        /// Like AbsolutePathMode, forwarded straight to the view model. The Multiple default is
        /// never forwarded unless the host sets a different value.
        /// </summary>
        public static readonly DependencyProperty TypeSelectionModeProperty = DependencyProperty.Register(
            TypeSelectionModePropertyName,
            typeof(SelectionMode),
            typeof(PathBuilderView),
            new PropertyMetadata(SelectionMode.Multiple, OnTypeSelectionModeChanged));

        /// <summary>
        /// Host-side input only: its callback copies the function into
        /// VmLoadCarbonTreeFunctionProperty, and nothing copies back.
        /// </summary>
        private static readonly DependencyProperty LoadCarbonTreeFunctionProperty = DependencyProperty.Register(
            LoadCarbonTreeFunctionPropertyName,
            typeof(Func<IList<ICarbonObjectRoot>>),
            typeof(PathBuilderView),
            new UIPropertyMetadata(null, OnLoadCarbonTreeFunctionPropertyChanged));

        /// <summary>
        /// Two-way mirror of VmPathProperty, which is bound to the view model's PathSelector. The
        /// host's Path and the editor's path therefore track each other.
        /// </summary>
        private static readonly DependencyProperty PathProperty = DependencyProperty.Register(
            PathPropertyName,
            typeof(string),
            typeof(PathBuilderView),
            new UIPropertyMetadata(string.Empty, OnPathChanged));

        /// <summary>
        /// Forwarded to the view model through RunViewModelAction, so a change made while the
        /// DataContext is not a PathBuilderViewModel is dropped.
        /// </summary>
        private static readonly DependencyProperty RootsAvailableProperty = DependencyProperty.Register(
            RootsAvailablePropertyName,
            typeof(bool),
            typeof(PathBuilderView),
            new PropertyMetadata(false, OnRootsAvailableChanged));

        /// <summary>
        /// Two-way mirror of VmSelectedObjectTypesProperty. The collection reference is copied, not
        /// its contents.
        /// </summary>
        private static readonly DependencyProperty SelectedObjectTypesProperty = DependencyProperty.Register(
            SelectedObjectTypesPropertyName,
            typeof(ObservableCollection<string>),
            typeof(PathBuilderView),
            new UIPropertyMetadata(null, SelectedObjectTypesPropertyChanged));

        private static readonly DependencyProperty VmAppliesToProperty = DependencyProperty.Register(
            VmAppliesToPropertyName,
            typeof(Guid),
            typeof(PathBuilderView),
            new PropertyMetadata(default(Guid), VmAppliesToPropertyChanged));

        /// <summary>
        /// Registered without a callback, because its value only travels outward through the
        /// OneWayToSource binding to the view model's LoadCarbonTree.
        /// </summary>
        private static readonly DependencyProperty VmLoadCarbonTreeFunctionProperty = DependencyProperty.Register(
            VmLoadCarbonTreeFunctionPropertyName,
            typeof(Func<IList<ICarbonObjectRoot>>),
            typeof(PathBuilderView),
            new PropertyMetadata(null));

        private static readonly DependencyProperty VmPathProperty = DependencyProperty.Register(
            VmPathPropertyName,
            typeof(string),
            typeof(PathBuilderView),
            new PropertyMetadata(null, OnVmPathPropertyChanged));

        private static readonly DependencyProperty VmSelectedObjectTypesProperty = DependencyProperty.Register(
            VmSelectedObjectTypesPropertyName,
            typeof(ObservableCollection<string>),
            typeof(PathBuilderView),
            new PropertyMetadata(null, VmSelectedObjectTypesPropertyChanged));

        #endregion

        #region Constructors and Destructor

        /// <summary>
        /// The order matters: RootGrid exists only after InitializeComponent, and the bindings and
        /// message registration read its DataContext. That DataContext must already be set by the
        /// XAML at that point.
        /// </summary>
        public PathBuilderView()
        {
            // The theme is set before InitializeComponent so the Telerik controls created there
            // pick it up; an existing Windows8Theme is kept rather than replaced.
            if (!(StyleManager.ApplicationTheme is Windows8Theme))
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            InitializeComponent();
            BindDependencyObjects();
            RegisterPathLanguage();
            RegisterForMessages();
        }

        #endregion

        #region Properties

        public bool AbsolutePathMode
        {
            get { return (bool) GetValue(AbsolutePathModeProperty); }
            set { SetValue(AbsolutePathModeProperty, value); }
        }

        public Guid AppliesTo
        {
            get { return (Guid) GetValue(AppliesToProperty); }
            set { SetValue(AppliesToProperty, value); }
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
        public Func<IList<ICarbonObjectRoot>> LoadCarbonTreeFunction
        {
            get { return (Func<IList<ICarbonObjectRoot>>) GetValue(LoadCarbonTreeFunctionProperty); }
            set { SetValue(LoadCarbonTreeFunctionProperty, value); }
        }

        public string Path
        {
            get { return (string) GetValue(PathProperty); }
            set { SetValue(PathProperty, value); }
        }

        public bool RootsAvailable
        {
            get { return (bool) GetValue(RootsAvailableProperty); }
            set { SetValue(RootsAvailableProperty, value); }
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Is binding target.")]
        public ObservableCollection<string> SelectedObjectTypes
        {
            get { return (ObservableCollection<string>)GetValue(SelectedObjectTypesProperty); }
            set { SetValue(SelectedObjectTypesProperty, value); }
        }

        public SelectionMode TypeSelectionMode
        {
            get { return (SelectionMode) GetValue(TypeSelectionModeProperty); }
            set { SetValue(TypeSelectionModeProperty, value); }
        }

        /// <summary>
        /// Null when the DataContext is missing or of another type. Every caller checks for that
        /// and then does nothing.
        /// </summary>
        private PathBuilderViewModel ViewModel
        {
            get { return RootGrid.DataContext as PathBuilderViewModel; }
        }

        #endregion

        #region Methods

        #region Private Methods

        private static string BuildPropertyFilter(GridViewDataControl gridView)
        {
            if (gridView == null)
            {
                return string.Empty;
            }

            var modelItems = gridView.ItemsSource as IList<CarbonPropertyNodeModel>;

            if (modelItems == null)
            {
                return string.Empty;
            }

            var rowFilters = BuildRowFilters(modelItems, gridView.SelectedCells);

            if (rowFilters == null)
            {
                return string.Empty;
            }

            var filterBuilder = new System.Text.StringBuilder();

            foreach (var rowFilter in rowFilters)
            {
                if (filterBuilder.Length > 0)
                {
                    filterBuilder.Append(" || ");
                }

                filterBuilder.Append(rowFilter);
            }

            // The parentheses only wrap an OR of two or more terms, so the filter stays one unit
            // if the view model combines it with other terms.
            if (rowFilters.Count > 1)
            {
                filterBuilder.Insert(0, "(").Append(")");
            }

            return filterBuilder.ToString();
        }

        private static string BuildRowFilter(CarbonPropertyNodeModel model)
        {
            return string.Concat("@", model.PropertyName, " == \"", model.PropertyValue, "\"");
        }

        /// <summary>
        /// Returns null only for null inputs, and an empty list when no selected cell belongs to
        /// the grid's items.
        /// </summary>
        private static IList<string> BuildRowFilters(IEnumerable<CarbonPropertyNodeModel> items, IEnumerable<GridViewCellInfo> cells)
        {
            if (items == null || cells == null)
            {
                return null;
            }

            var itemSet = new HashSet<CarbonPropertyNodeModel>(items);
            // The inner HashSet collapses several selected cells of one row into a single filter.
            // Only cells whose Item is among the grid's items are kept, and the output order
            // follows the set's enumeration.
            return (from item in new HashSet<CarbonPropertyNodeModel>(cells.Select(x => x.Item).OfType<CarbonPropertyNodeModel>().Where(itemSet.Contains)) select BuildRowFilter(item)).ToList();
        }

        /// <summary>
        /// Only a Failure status produces feedback; every other status is ignored here.
        /// </summary>
        private static void HandleLoadMessage(PathBuilderLoadMessage loadMessage)
        {
            if (loadMessage.Status == PathBuilderLoadMessageStatus.Failure)
            {
                System.Windows.MessageBox.Show(TextExpressions.PathBuilderLoadFailureMessage);
            }
        }

        private static void HandleNonFatalErrorMessage(NonfatalErrorMessage message)
        {
            if (message == null)
            {
                return;
            }

            var messageWindow = new AlsavioAlertWindow();
            messageWindow.Title = message.Title;
            // Caption and content are joined by a line break and trimmed. A missing caption then
            // leaves no leading blank line, and if both are missing the text is empty.
            messageWindow.Text = string.Concat(message.Caption ?? string.Empty, Environment.NewLine, message.Content ?? string.Empty).Trim();
            messageWindow.ShowDialog();
        }

        /// <summary>
        /// Shows a modal yes/no warning and hands the answer back through the message's SetResult
        /// callback. That lets the sender continue with or abandon an invalid path. Nothing is
        /// shown when there is no callback to receive the answer.
        /// </summary>
        private static void HandleShowInvalidPathWarningMessage(PathBuilderShowInvalidPathWarningMessage message)
        {
            if (message == null || message.SetResult == null)
            {
                return;
            }

            var result = YesNoDialog.Show(DialogType.Warning, TextExpressions.PathBuilder_InvalidSyntaxWarning_Caption, TextExpressions.PathBuilder_InvalidSyntaxWarning_Question, TextExpressions.PathBuilder_InvalidSyntaxWarning_Caption, null);
            message.SetResult(result);
        }

        private static void HandleValidationMessage(PathValidationResult validationMessage)
        {
            var feedback = new System.Text.StringBuilder();

            switch (validationMessage.Status)
            {
                case PathBuilderValidationMessageStatus.Success:
                    // The success text is formatted with the number of results; Count() enumerates
                    // Results once.
                    feedback.Append(string.Format(System.Globalization.CultureInfo.CurrentCulture, TextExpressions.PathBuilderDialog_ValidationSuccessfulMessage, validationMessage.Results.Count()));
                    break;
                case PathBuilderValidationMessageStatus.Failure:
                    feedback.Append(TextExpressions.PathBuilderDialog_ValidationFailedMessage);
                    break;
                case PathBuilderValidationMessageStatus.SyntaxError:
                    feedback.Append(TextExpressions.PathBuilderDialog_ValidationFailed_SyntaxErrorMessage);
                    break;
            }

            // Statuses other than the three handled above leave the builder empty, so no box
            // appears for them.
            if (!string.IsNullOrWhiteSpace(feedback.ToString()))
            {
                System.Windows.MessageBox.Show(feedback.ToString());
            }
        }

        /// <summary>
        /// Forwards the new value only when the view model is reachable.
        /// </summary>
        private static void OnAbsolutePathModeChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            RunViewModelAction(source, x => x.AbsolutePathMode = (bool) e.NewValue);
        }

        private static void OnAppliesToPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var pathBuilder = source as PathBuilderView;

            if (pathBuilder == null)
            {
                return;
            }

            // Copies the host value into the Vm twin, whose binding pushes it into the view
            // model's AppliesTo.
            pathBuilder.SetValue(VmAppliesToProperty, e.NewValue);
        }

        private static void OnLoadCarbonTreeFunctionPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var pathBuilder = source as PathBuilderView;

            if (pathBuilder == null)
            {
                return;
            }

            // The Vm twin's OneWayToSource binding then hands the function to the view model's
            // LoadCarbonTree.
            pathBuilder.SetValue(VmLoadCarbonTreeFunctionProperty, e.NewValue);
        }

        private static void OnPathChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var pathBuilder = source as PathBuilderView;

            if (pathBuilder == null)
            {
                return;
            }

            // Outward half of the Path mirror; OnVmPathPropertyChanged is the inward half.
            pathBuilder.SetValue(VmPathProperty, e.NewValue);
        }

        private static void OnRootsAvailableChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            RunViewModelAction(source, x => x.RootsAvailable = (bool) e.NewValue);
        }

        private static void OnTypeSelectionModeChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            RunViewModelAction(source, x => x.TypeSelectionMode = (SelectionMode) e.NewValue);
        }

        /// <summary>
        /// Inward half: a PathSelector change in the view model reaches the host's Path through
        /// this copy.
        /// </summary>
        private static void OnVmPathPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var pathBuilder = source as PathBuilderView;

            if (pathBuilder == null)
            {
                return;
            }

            pathBuilder.SetValue(PathProperty, e.NewValue);
        }

        /// <summary>
        /// Shared guard for the callbacks that write view-model properties directly. The action is
        /// skipped when the source is not this view or no view model is attached.
        /// </summary>
        private static void RunViewModelAction(DependencyObject source, Action<PathBuilderViewModel> action)
        {
            var pathBuilder = source as PathBuilderView;

            if (pathBuilder == null)
            {
                return;
            }

            var viewModel = pathBuilder.ViewModel;

            if (viewModel == null)
            {
                return;
            }

            action(viewModel);
        }

        private static void SelectedObjectTypesPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var pathBuilder = source as PathBuilderView;

            if (pathBuilder == null)
            {
                return;
            }

            // The reference is passed on, so the host and the view model then share one
            // ObservableCollection instance.
            pathBuilder.SetValue(VmSelectedObjectTypesProperty, e.NewValue);
        }

        private static void VmAppliesToPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var pathBuilder = source as PathBuilderView;

            if (pathBuilder == null)
            {
                return;
            }

            // Carries view-model edits of AppliesTo back out to the host property.
            pathBuilder.SetValue(AppliesToProperty, e.NewValue);
        }

        private static void VmSelectedObjectTypesPropertyChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var pathBuilder = source as PathBuilderView;

            if (pathBuilder == null)
            {
                return;
            }

            pathBuilder.SetValue(SelectedObjectTypesProperty, e.NewValue);
        }

        /// <summary>
        /// Each binding uses the DataContext object present at this moment as its Source, so
        /// replacing RootGrid's DataContext later does not move these bindings. Two-way bindings
        /// make view-model changes come back through the Vm callbacks. The load function binding is
        /// OneWayToSource because only the view supplies it.
        /// </summary>
        private void BindDependencyObjects()
        {
            var vmPathBinding = new Binding
            {
                Source = RootGrid.DataContext,
                Mode = BindingMode.TwoWay,
                Path = new PropertyPath("PathSelector")
            };
            SetBinding(VmPathProperty, vmPathBinding);

            var loadCarbonTreeBinding = new Binding
            {
                Source = RootGrid.DataContext,
                Mode = BindingMode.OneWayToSource,
                Path = new PropertyPath("LoadCarbonTree")
            };
            SetBinding(VmLoadCarbonTreeFunctionProperty, loadCarbonTreeBinding);

            var selectedObjectTypesBinding = new Binding
            {
                Source = RootGrid.DataContext,
                Mode = BindingMode.TwoWay,
                Path = new PropertyPath(SelectedObjectTypesPropertyName)
            };
            SetBinding(VmSelectedObjectTypesProperty, selectedObjectTypesBinding);

            var vmAppliesToBinding = new Binding
            {
                Source = RootGrid.DataContext,
                Mode = BindingMode.TwoWay,
                Path = new PropertyPath(AppliesToPropertyName)
            };
            SetBinding(VmAppliesToProperty, vmAppliesToBinding);
        }

        /// <summary>
        /// Expanding a node also selects it, so the selected item follows the node the user opened.
        /// </summary>
        private void BrowserTreeView_OnExpanded(object sender, RadRoutedEventArgs e)
        {
            var item = e.OriginalSource as RadTreeViewItem;

            if (item == null)
            {
                return;
            }

            item.IsSelected = true;
        }

        /// <summary>
        /// Only nodes reporting children get load-on-demand, which keeps the expander from showing
        /// on leaves. Root nodes with children open at once, which starts loading their first
        /// level. Every prepared item gets the drag handler.
        /// </summary>
        private void BrowserTreeView_OnItemPrepared(object sender,
            RadTreeViewItemPreparedEventArgs e)
        {
            var model = e.PreparedItem.DataContext as PathBuilderObjectNodeModel;

            if (model == null)
            {
                return;
            }

            if (model.HasChildren)
            {
                e.PreparedItem.IsLoadOnDemandEnabled = true;

                if (model.IsRoot)
                {
                    e.PreparedItem.IsExpanded = true;
                }
            }
            else
            {
                e.PreparedItem.IsLoadOnDemandEnabled = false;
            }

            e.PreparedItem.MouseMove += BrowserTreeViewItem_OnMouseMove;
        }

        /// <summary>
        /// Disables the filter UI on the grid column whose UniqueName is PropertyName. It does
        /// nothing when the sender is not a RadGridView.
        /// </summary>
        private void BrowserTreeView_OnLoaded(object sender, RoutedEventArgs e)
        {
            var gridView = sender as RadGridView;

            if (gridView == null)
            {
                return;
            }

            foreach (Telerik.Windows.Controls.GridViewColumn column in gridView.Columns)
            {
                if (column.UniqueName != "PropertyName")
                {
                    continue;
                }

                column.IsFilterable = false;
            }
        }

        /// <summary>
        /// Loads the expanded node's children; the completion callback is empty because the tree
        /// updates from the model itself.
        /// </summary>
        private void BrowserTreeView_OnLoadOnDemand(object sender, RadRoutedEventArgs e)
        {
            var item = e.OriginalSource as RadTreeViewItem;

            if (item == null)
            {
                return;
            }

            var model = item.DataContext as PathBuilderObjectNodeModel;

            if (model == null)
            {
                return;
            }

            if (model.HasChildren)
            {
                model.LoadChildren(() => { });
            }
        }

        /// <summary>
        /// Starts a copy drag of the node as text, formatted for the view model's current selector
        /// mode. The left button drags ToDragDropString and the right button drags BuildObjectPath.
        /// If both are pressed the right-button text wins because it is assigned last. DoDragDrop
        /// returns only when the drag ends.
        /// </summary>
        private void BrowserTreeViewItem_OnMouseMove(object sender, MouseEventArgs e)
        {
            OnMouseMove(e);

            var item = sender as RadTreeViewItem;

            if (item == null)
            {
                return;
            }

            var model = item.Item as PathBuilderObjectNodeModel;

            if (model == null)
            {
                return;
            }

            if (ViewModel == null)
            {
                return;
            }

            DataObject dataObject = null;

            if (e.LeftButton == MouseButtonState.Pressed)
            {
                dataObject = new DataObject(DataFormats.StringFormat, model.ToDragDropString(ViewModel.CurrentObjectSelectorMode));
            }

            if (e.RightButton == MouseButtonState.Pressed)
            {
                dataObject = new DataObject(DataFormats.StringFormat, model.BuildObjectPath(ViewModel.CurrentObjectSelectorMode));
            }

            if (dataObject != null)
            {
                DragDrop.DoDragDrop(this, dataObject, DragDropEffects.Copy);
            }
        }

        private void HandleResetBrowserTreeMessage(ResetBrowserTreeMessage message)
        {
            ResetBrowserTree();
        }

        /// <summary>
        /// The handler is detached while the selection is set from code. Otherwise the change would
        /// send PathBuilderSelectedObjectTypesChangedMessage back to the view model that requested
        /// it.
        /// </summary>
        private void HandleSelectTheseObjectTypesMessage(PathBuilderSelectTheseObjectTypesMessage message)
        {
            SelectedObjectTypesListBox.SelectionChanged -= SelectedObjectTypesListBox_OnSelectionChanged;

            SelectedObjectTypesListBox.SelectedItems.Clear();
            SelectedObjectTypesListBox.SelectionHelper.SelectItems(message.ObjectTypes);

            SelectedObjectTypesListBox.SelectionChanged += SelectedObjectTypesListBox_OnSelectionChanged;
        }

        /// <summary>
        /// Rebuilds the object selector for the current tree selection so it matches the newly
        /// chosen mode.
        /// </summary>
        private void ObjectSelectorModeComboBox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            UpdateViewModelObjectSelector(BrowserTreeView);
        }

        /// <summary>
        /// Only drag-droppable path elements get a drag handler; the others stay inert.
        /// </summary>
        private void PathElementTreeView_OnItemPrepared(object sender, RadTreeViewItemPreparedEventArgs e)
        {
            var treeViewItem = e.PreparedItem.Item as PathElementTreeViewItem;

            if (treeViewItem == null)
            {
                return;
            }

            if (treeViewItem.IsDragDroppable)
            {
                e.PreparedItem.MouseMove += PathElementTreeViewItem_OnMouseMove;
            }
        }

        /// <summary>
        /// Double-click appends the element's text to the end of the editor text, not at the caret.
        /// </summary>
        private void PathElementTreeViewItem_OnDoubleClick(object sender, RadRoutedEventArgs e)
        {
            var item = e.Source as RadTreeViewItem;

            if (item == null)
            {
                return;
            }

            var treeViewItem = item.Item as PathElementTreeViewItem;

            if (treeViewItem == null)
            {
                return;
            }

            if (treeViewItem.IsDragDroppable)
            {
                PathSelectorSyntaxEditor.Text += treeViewItem.DragDropString;
            }
        }

        private void PathElementTreeViewItem_OnMouseMove(object sender, MouseEventArgs e)
        {
            OnMouseMove(e);

            var item = sender as RadTreeViewItem;

            if (item == null)
            {
                return;
            }

            var treeViewItem = item.Item as PathElementTreeViewItem;

            if (treeViewItem == null)
            {
                return;
            }

            if (e.LeftButton == MouseButtonState.Pressed)
            {
                DragDrop.DoDragDrop(this, new DataObject(DataFormats.StringFormat, (treeViewItem.DragDropString)), DragDropEffects.Copy);
            }
        }

        /// <summary>
        /// Drags the text block's own text, so any visible path part can be dropped into the
        /// editor.
        /// </summary>
        private void PathPartTextBlock_OnMouseMove(object sender, MouseEventArgs e)
        {
            OnMouseMove(e);

            var item = sender as TextBlock;

            if (item == null)
            {
                return;
            }

            if (e.LeftButton == MouseButtonState.Pressed)
            {
                DragDrop.DoDragDrop(this, new DataObject(DataFormats.StringFormat, item.Text), DragDropEffects.Copy);
            }
        }

        /// <summary>
        /// Gives the editor focus after a paste or drop so typing can continue there.
        /// </summary>
        private void PathSelectorSyntaxEditor_OnPasteDragDrop(object sender, PasteDragDropEventArgs e)
        {
            PathSelectorSyntaxEditor.Focus();
        }

        private void PropertiesGridView_OnSelectedCellsChanged(object sender, GridViewSelectedCellsChangedEventArgs e)
        {
            var gridView = sender as RadGridView;
            UpdateViewModelPropertyFilter(gridView);
        }

        /// <summary>
        /// Registration is skipped entirely when no view model is attached. The InstanceId token
        /// keeps each view bound to its own view model's messages when several path builders exist
        /// at once.
        /// </summary>
        private void RegisterForMessages()
        {
            if (this.ViewModel == null)
            {
                return;
            }

            Messenger.Default.Register<PathBuilderLoadMessage>(this, this.ViewModel.InstanceId, HandleLoadMessage);
            Messenger.Default.Register<ResetBrowserTreeMessage>(this, this.ViewModel.InstanceId, HandleResetBrowserTreeMessage);
            Messenger.Default.Register<PathValidationResult>(this, this.ViewModel.InstanceId, HandleValidationMessage);
            Messenger.Default.Register<PathBuilderSelectTheseObjectTypesMessage>(this, this.ViewModel.InstanceId, HandleSelectTheseObjectTypesMessage);
            Messenger.Default.Register<PathBuilderShowInvalidPathWarningMessage>(this, this.ViewModel.InstanceId, HandleShowInvalidPathWarningMessage);
            Messenger.Default.Register<NonfatalErrorMessage>(this, this.ViewModel.InstanceId, HandleNonFatalErrorMessage);
        }

        /// <summary>
        /// The ambient parse dispatcher is a static setting, so it applies to every Actipro editor
        /// in the process. Parsing then runs on a background thread instead of the UI thread.
        /// </summary>
        private void RegisterPathLanguage()
        {
            ActiproSoftware.Text.Parsing.AmbientParseRequestDispatcherProvider.Dispatcher = new ThreadedParseRequestDispatcher();

            var pathGrammar = new PathGrammar();
            // The Irony grammar is wrapped as the editor's language, giving syntax highlighting
            // and parsing of path text.
            PathSelectorSyntaxEditor.Document.Language = new IronySyntaxLanguage<PathGrammar>(pathGrammar);

            PathSelectorSyntaxEditor.IsDelimiterHighlightingEnabled = true;
        }

        /// <summary>
        /// Collapses every generated child subtree under the first top-level node while leaving
        /// that node open. Children without a generated container are skipped.
        /// </summary>
        private void ResetBrowserTree()
        {
            if (BrowserTreeView.Items.Count <= 0)
            {
                return;
            }

            var ipc = BrowserTreeView.ItemContainerGenerator.ContainerFromIndex(0) as RadTreeViewItem;

            if (ipc == null)
            {
                return;
            }

            foreach (var item in ipc.Items)
            {
                var treeViewItem = ipc.ItemContainerGenerator.ContainerFromItem(item) as RadTreeViewItem;

                if (treeViewItem == null)
                {
                    continue;
                }

                treeViewItem.CollapseAll();
            }
        }

        private void SelectedObjectTypesListBox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var typesListBox = sender as RadListBox;

            if (typesListBox == null)
            {
                return;
            }

            // Blank or non-string items are dropped before the remaining type names are sent to
            // the view model under its InstanceId.
            var selectedObjectTypes = typesListBox.SelectedItems.OfType<string>().Where(x => !string.IsNullOrWhiteSpace(x)).ToList();

            Messenger.Default.Send(new PathBuilderSelectedObjectTypesChangedMessage(selectedObjectTypes), this.ViewModel.InstanceId);
        }

        /// <summary>
        /// Stores the selected node's object path, built in the view model's current mode, as the
        /// view model's CurrentObjectSelector. Nothing changes when no PathBuilderObjectNodeModel
        /// is selected.
        /// </summary>
        private void UpdateViewModelObjectSelector(RadTreeView treeView)
        {
            if (treeView == null)
            {
                return;
            }

            var selectedItem = treeView.SelectedItem as PathBuilderObjectNodeModel;

            if (selectedItem == null)
            {
                return;
            }

            if (ViewModel == null)
            {
                return;
            }

            ViewModel.CurrentObjectSelector = selectedItem.BuildObjectPath(ViewModel.CurrentObjectSelectorMode);
        }

        private void UpdateViewModelPropertyFilter(GridViewDataControl gridView)
        {
            if (gridView == null)
            {
                return;
            }

            var filter = BuildPropertyFilter(gridView);

            // An empty filter is not written, so clearing the grid selection leaves the previous
            // CurrentPropertyFilter in the view model.
            if (string.IsNullOrWhiteSpace(filter))
            {
                return;
            }

            if (ViewModel == null)
            {
                return;
            }

            ViewModel.CurrentPropertyFilter = filter;
        }

        #endregion

        #endregion
    }
}
