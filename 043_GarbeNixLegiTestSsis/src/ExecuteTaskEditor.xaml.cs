/*
 * Code-behind for an element editor that lets the user pick an SSIS task from a tree. The
 * constructor creates its view model and wires two view-model events. When an ExecuteTaskAction is
 * handed in, the editor passes it to the view model and then scrolls the tree to the selected
 * item. If the tree is not loaded yet, that scroll is deferred until its Loaded event. After a
 * view-model refresh, the tree is scrolled to the item named in the event arguments. Commit always
 * reports a valid result.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using Telerik.Windows.Controls;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Ssis.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using GarbeNix.Common.Options;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Interaction logic for ExecuteTaskEditor.xaml
    /// </summary>
    public partial class ExecuteTaskEditor : ElementEditor
    {
        #region Constructors

        public ExecuteTaskEditor()
        {
            InitializeComponent();
            // The view model gets a fresh Guid, a wrapper around this control's Dispatcher, and a
            // dialog provider titled with the editor's localized caption.
            DataContext = ViewModel = new ExecuteTaskEditorViewModel(
                Guid.NewGuid(),
                new GarbeNix.UI.Helper.DispatcherWrapper(this.Dispatcher),
                VsDialogProviderFactory.CreateDialogProvider(
                this, Strings.ExecuteTaskEditor_ExecuteTaskEditor_Execute_Task));

            // Forwards the view model's commit request to the base editor through
            // RaiseCommitRequired.
            ViewModel.CommitRequired += ViewModelOnCommitRequired;
            ViewModel.RefreshedHandler += OnRefreshed;
        }

        #endregion

        #region Event Handlers

        private void ViewModelOnCommitRequired(object sender, EventArgs e)
        {
            RaiseCommitRequired();
        }

        #endregion

        #region Public Properties

        public ExecuteTaskEditorViewModel ViewModel { get; private set; }

        #endregion

        protected override void SetEditableParameters(IOptionGroup editableParameters)
        {
            var action = Element as ExecuteTaskAction;
            if (action != null)
            {
                ViewModel.SetElement(action);
            }

            // Tree item containers do not exist before the tree loads, so the scroll waits for the
            // Loaded event.
            if (!TasksTreeView.IsLoaded)
            {
                TasksTreeView.Loaded += TasksTreeViewOnLoaded;
                return;
            }

            BringSelectedItemIntoView();
        }

        private void TasksTreeViewOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Unsubscribes first so the handler runs for one load only.
            TasksTreeView.Loaded -= TasksTreeViewOnLoaded;
            BringSelectedItemIntoView();
        }

        /// <summary>
        /// Builds the chain from the selected item up through Parent links, inserting at index 0 so
        /// the list runs root first.
        /// </summary>
        private void BringSelectedItemIntoView()
        {
            SsisItem selected = ViewModel.SelectedTreeItem;
            if (selected == null)
                return;

            List<SsisItem> selectionStack = new List<SsisItem>();

            while (selected != null)
            {
                selectionStack.Insert(0, selected);
                selected = selected.Parent;
            }

            BringItemsIntoView(selectionStack);
        }

        /// <summary>
        /// Descends one tree level per node. At each level, UpdateLayout is called so item
        /// containers are generated, then the container for the node is looked up. Every level
        /// except the last is expanded so its children can be reached, and each one is brought into
        /// view. Example: [Package, Sequence, Task] expands Package and Sequence and scrolls to
        /// Task. The walk stops quietly if a node is not among its parent's items or its container
        /// is not generated.
        /// </summary>
        private void BringItemsIntoView(IList<SsisItem> nodes)
        {
            System.Windows.Controls.ItemsControl parentItemContainer = TasksTreeView;
            for (int i = 0; i < nodes.Count; i++)
            {
                parentItemContainer.UpdateLayout();
                int index = parentItemContainer.Items.IndexOf(nodes[i]);

                if (index < 0)
                {
                    return;
                }

                var nextItemContainer =
                    parentItemContainer.ItemContainerGenerator.ContainerFromIndex(index) as RadTreeViewItem;

                if (nextItemContainer == null)
                {
                    return;
                }

                if (i < nodes.Count - 1)
                {
                    nextItemContainer.IsExpanded = true;
                }
                nextItemContainer.BringIntoView();
                parentItemContainer = nextItemContainer;
            }
        }

        /// <summary>
        /// Does the same root-first walk as BringSelectedItemIntoView, but for the item carried in
        /// the refresh event instead of the current selection.
        /// </summary>
        private void OnRefreshed(object sender, ExecuteTaskEditorRefreshedEventArgs e)
        {
            SsisItem selected = e.SsisItem;

            List<SsisItem> selectionStack = new List<SsisItem>();

            while (selected != null)
            {
                selectionStack.Insert(0, selected);
                selected = selected.Parent;
            }

            BringItemsIntoView(selectionStack);
        }

        /// <summary>
        /// Throws for a null callback; otherwise the callback is invoked at once with
        /// ValidationResult.Valid, without checking anything.
        /// </summary>
        protected override void Commit(Action<IValidationResult> onComplete)
        {
            if (onComplete == null)
            {
                throw new ArgumentNullException("onComplete");
            }

            onComplete(ValidationResult.Valid);
        }
    }
}
