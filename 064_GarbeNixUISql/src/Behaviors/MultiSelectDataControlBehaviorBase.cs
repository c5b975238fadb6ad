/*
 * Keeps a bindable ObservableCollection<T> in two-way sync with the selection of the DataControl
 * the behavior is attached to. A grid SelectionChanged event flows through OnSelectionChanged into
 * SelectedItems. Edits to SelectedItems flow through SelectedItemsChanged into the grid's own
 * SelectedItems. Assigning a new collection goes through PropertyChangedCallback to
 * WireNewSelectedItems, which unhooks the old collection, copies the new one's items into the grid
 * and then subscribes to it. The shared _isSelectionChangedInProgress flag stops
 * OnSelectionChanged from reacting to grid changes the behavior makes itself. The Contains checks
 * keep echoed edits from adding duplicates.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Windows.Interactivity;
using Telerik.Windows.Controls;

namespace GarbeNix.UI.Sql.Behaviors
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi", Justification = "Existing interface")]
    public class MultiSelectDataControlBehaviorBase<T> : Behavior<DataControl>
    {
        #region Properties
        /// <summary>
        /// Registered once per closed generic type, so each T has its own property; every value
        /// change, including the constructor's assignment, is routed to PropertyChangedCallback.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes", Justification = "TODO: Should fix this one.")]
        public static readonly DependencyProperty SelectedItemsProperty = DependencyProperty.Register(
            "SelectedItems",
            typeof(ObservableCollection<T>),
            typeof(MultiSelectDataControlBehaviorBase<T>),
            new PropertyMetadata(
                new ObservableCollection<T>(),
                PropertyChangedCallback));
        #endregion

        #region Constructors and Destructor
        public MultiSelectDataControlBehaviorBase()
        {
            // This assignment fires PropertyChangedCallback, which subscribes to the new
            // collection; AssociatedObject is still null here, so nothing is copied into a grid.
            SelectedItems = new ObservableCollection<T>();
        }
        #endregion

        #region Methods
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "TODO: Fix")]
        public ObservableCollection<T> SelectedItems
        {
            get
            {
                return
                    (ObservableCollection<T>)GetValue(SelectedItemsProperty);
            }
            set
            {
                SetValue(SelectedItemsProperty, value);
            }
        }

        /// <summary>
        /// Called when the behavior is attached.
        /// </summary>
        protected override void OnAttached()
        {
            base.OnAttached();
            // Only the grid-to-collection direction is hooked here; the collection-to-grid
            // direction is hooked by WireNewSelectedItems whenever SelectedItems is assigned.
            AssociatedObject.SelectionChanged += OnSelectionChanged;
        }

        /// <summary>
        /// Called when the behavior is being detached.
        /// </summary>
        protected override void OnDetaching()
        {
            base.OnDetaching();
            // Both directions are unhooked; the null check is needed because SelectedItems can be
            // set to null.
            AssociatedObject.SelectionChanged -= OnSelectionChanged;
            if (SelectedItems != null)
            {
                SelectedItems.CollectionChanged -= SelectedItemsChanged;
            }
        }

        private static void PropertyChangedCallback(
            DependencyObject sender,
            DependencyPropertyChangedEventArgs args)
        {
            // Returns without doing anything when the sender is not a behavior of this same T.
            var behavior = (sender as MultiSelectDataControlBehaviorBase<T>);
            if (behavior == null)
            {
                return;
            }

            // The old value is taken as INotifyCollectionChanged, so it only needs to raise
            // CollectionChanged to be unhooked, while the new value must be an
            // ObservableCollection<T> to be wired.
            behavior.WireNewSelectedItems(
                 args.OldValue as INotifyCollectionChanged,
                 args.NewValue as ObservableCollection<T>);
        }

        /// <summary>
        /// Set while the behavior itself is changing the grid's selection, so the resulting
        /// SelectionChanged events are ignored instead of being written back.
        /// </summary>
        private bool _isSelectionChangedInProgress = false;

        private void OnSelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            if (_isSelectionChangedInProgress)
            {
                return;
            }

            // In the case where the SelectedItems is replaced (not just cleared), we create a new collection.
            // This is to accomodate the XAML way of declaring a list with out-of-the-box Behavior support for init.
            if (SelectedItems == null)
            {
                SelectedItems = new ObservableCollection<T>();
            }

            // Changing SelectedItems below raises SelectedItemsChanged, which writes to the grid;
            // that write finds each item already present and adds nothing.
            _isSelectionChangedInProgress = true;
            // Removals run before additions. For example, moving a single selection from A to B
            // gives RemovedItems {A} and AddedItems {B}, so [A] becomes [B].
            foreach (T item in e.RemovedItems)
            {
                if (SelectedItems.Contains(item))
                {
                    SelectedItems.Remove(item);
                }
            }

            foreach (T item in e.AddedItems)
            {
                if (!SelectedItems.Contains(item))
                {
                    SelectedItems.Add(item);
                }
            }
            _isSelectionChangedInProgress = false;
        }

        private void SelectedItemsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // AssociatedObject is null until the behavior is attached, so there is no grid to update.
            if (AssociatedObject == null)
            {
                return;
            }

            var collection = AssociatedObject.SelectedItems;
            // A Reset event, such as the one SelectedItems.Clear() raises, carries no item lists,
            // so the whole grid selection is cleared.
            if (e.Action == NotifyCollectionChangedAction.Reset)
            {
                collection.Clear();
                return;
            }

            // A Replace event fills both OldItems and NewItems, so it is applied as a removal
            // followed by an addition.
            if (e.OldItems != null)
            {
                foreach (var item in e.OldItems)
                {
                    if (collection.Contains(item))
                    {
                        collection.Remove(item);
                    }
                }
            }

            if (e.NewItems != null)
            {
                foreach (var item in e.NewItems)
                {
                    if (!collection.Contains(item))
                    {
                        collection.Add(item);
                    }
                }
            }
        }

        /// <summary>
        /// Moves the SelectedItemsChanged subscription from the old collection to the new one. If a
        /// grid is attached, it also replaces the grid's selection with the new collection's items.
        /// </summary>
        private void WireNewSelectedItems(INotifyCollectionChanged oldValue, ObservableCollection<T> newValue)
        {
            if (oldValue != null)
            {
                oldValue.CollectionChanged -= SelectedItemsChanged;
            }

            // A null collection leaves the grid's selection untouched and is not subscribed to.
            if (newValue == null)
            {
                return;
            }

            DataControl dataGrid = AssociatedObject;

            if (dataGrid != null)
            {
                ObservableCollection<object> snapshot = dataGrid.SelectedItems;
                // The previous flag value is restored rather than cleared, so a call made while
                // OnSelectionChanged is running does not end its suppression early.
                bool wasInProgress = _isSelectionChangedInProgress;
                _isSelectionChangedInProgress = true;
                // After this, the grid selects exactly the new collection's items; for example, a
                // new collection [X, Y] leaves only X and Y selected.
                snapshot.Clear();
                foreach (T item in newValue)
                {
                    snapshot.Add(item);
                }
                _isSelectionChangedInProgress = wasInProgress;
            }

            // Subscribing last means later edits to the new collection reach the grid.
            newValue.CollectionChanged += SelectedItemsChanged;
        }
        #endregion
    }
}
