// Stand-in for Telerik.Windows.Data collections (Telerik UI for WPF): RadObservableCollection with AddRange,
// CollectionChanging and ItemChanged notifications. Written from the callers' use.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;

namespace Telerik.Windows.Data
{
    public class CollectionChangingEventArgs : CancelEventArgs
    {
        public CollectionChangingEventArgs(CollectionChangeAction action, object item, int index)
        {
            Action = action;
            Item = item;
            Index = index;
        }

        public CollectionChangeAction Action { get; private set; }
        public object Item { get; private set; }
        public int Index { get; private set; }
    }

    public class ItemChangedEventArgs<T> : EventArgs
    {
        public ItemChangedEventArgs(T item, string propertyName)
        {
            Item = item;
            PropertyName = propertyName;
        }

        public T Item { get; private set; }
        public string PropertyName { get; private set; }
    }

    /// <summary>An observable collection that can add many items at once and tells before it changes.</summary>
    public class RadObservableCollection<T> : ObservableCollection<T>
    {
        public RadObservableCollection() { }
        public RadObservableCollection(IEnumerable<T> items) : base(items) { }

        public event EventHandler<CollectionChangingEventArgs> CollectionChanging;

        public virtual void AddRange(IEnumerable<T> items)
        {
            if (items == null) throw new ArgumentNullException("items");
            foreach (var item in new List<T>(items)) Add(item);
        }

        public virtual void RemoveRange(IEnumerable<T> items)
        {
            foreach (var item in new List<T>(items)) Remove(item);
        }

        protected virtual bool OnCollectionChanging(CollectionChangingEventArgs e)
        {
            var handler = CollectionChanging;
            if (handler != null) handler(this, e);
            return !e.Cancel;
        }

        protected override void InsertItem(int index, T item)
        {
            if (OnCollectionChanging(new CollectionChangingEventArgs(CollectionChangeAction.Add, item, index)))
                base.InsertItem(index, item);
        }

        protected override void RemoveItem(int index)
        {
            if (OnCollectionChanging(new CollectionChangingEventArgs(CollectionChangeAction.Remove, this[index], index)))
                base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            if (OnCollectionChanging(new CollectionChangingEventArgs(CollectionChangeAction.Refresh, null, -1)))
                base.ClearItems();
        }
    }

    /// <summary>An observable collection that also reports property changes of the items it holds.</summary>
    public class ObservableItemCollection<T> : RadObservableCollection<T> where T : INotifyPropertyChanged
    {
        public event EventHandler<ItemChangedEventArgs<T>> ItemChanged;

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (e.OldItems != null)
                foreach (T item in e.OldItems) if (item != null) item.PropertyChanged -= OnItemPropertyChanged;
            if (e.Action == NotifyCollectionChangedAction.Reset)
                foreach (T item in this) { if (item != null) { item.PropertyChanged -= OnItemPropertyChanged; item.PropertyChanged += OnItemPropertyChanged; } }
            if (e.NewItems != null)
                foreach (T item in e.NewItems) if (item != null) item.PropertyChanged += OnItemPropertyChanged;
            base.OnCollectionChanged(e);
        }

        protected override void ClearItems()
        {
            foreach (T item in this) if (item != null) item.PropertyChanged -= OnItemPropertyChanged;
            base.ClearItems();
        }

        private void OnItemPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnItemChanged(new ItemChangedEventArgs<T>((T)sender, e.PropertyName));
        }

        protected virtual void OnItemChanged(ItemChangedEventArgs<T> e)
        {
            var handler = ItemChanged;
            if (handler != null) handler(this, e);
        }
    }
}
