using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;

using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Each element added gets an owner and a unique name, and each removed one has its owner
    /// cleared. Renames are kept unique and then reported through ElementNameChanged.
    /// </summary>
    public sealed class OwnerList<T> : ObservableCollection<T>, INotifiableList<T> where T : INamedComponent
    {
        public event EventHandler<ElementNameChangedEventArgs<T>> ElementNameChanged;

        private readonly Action<T> _assignOwner;
        private readonly Action<T> _clearOwner;

        /// <summary>
        /// Holds the child being renamed by this list, so the PropertyChanged event raised by that
        /// rename is ignored.
        /// </summary>
        private T _changingChild;

        public OwnerList(Action<T> assignOwner, Action<T> clearOwner)
            : this(Enumerable.Empty<T>(), assignOwner, clearOwner) { }

        public OwnerList(IEnumerable<T> steps, Action<T> assignOwner, Action<T> clearOwner)
            : base(steps)
        {
            if (steps == null)
            {
                throw new ArgumentNullException("steps");
            }

            if (assignOwner == null)
            {
                throw new ArgumentNullException("assignOwner");
            }

            if (clearOwner == null)
            {
                throw new ArgumentNullException("clearOwner");
            }

            _assignOwner = assignOwner;
            _clearOwner = clearOwner;

            // The handler is attached only after base(steps) has copied the initial items, so those
            // items get their owner, unique name and rename listener here.
            CollectionChanged += OnCollectionChanged;
            this.ToList().Each(AssignOwner);
            this.OfType<INotifyPropertyChanged>().Each(x => { x.PropertyChanged += OnChildPropertyChanged; } );
        }

        private void OnCollectionChanged(object sender, NotifyCollectionChangedEventArgs args)
        {
            if (args == null)
            {
                return;
            }

            switch (args.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    // add new items to the owner list
                    args.NewItems.OfType<T>().Each(AssignOwner);

                    // add listeners for each new collection item that implements INotifyPropertyChanged
					args.NewItems.OfType<INotifyPropertyChanged>().Each(x => { x.PropertyChanged += OnChildPropertyChanged; } );
                    break;
                case NotifyCollectionChangedAction.Remove:
                    // remove old items from the owner list
                    args.OldItems.OfType<T>().Each(_clearOwner);

                    // remove listeners for each old collection item that implements INotifyPropertyChanged
					args.OldItems.OfType<INotifyPropertyChanged>().Each(x => { x.PropertyChanged -= OnChildPropertyChanged; } );
                    break;
                case NotifyCollectionChangedAction.Replace:
                    // remove old items from the owner list
                    args.OldItems.OfType<T>().Each(_clearOwner);

                    // remove listeners for each old collection item that implements INotifyPropertyChanged
					args.OldItems.OfType<INotifyPropertyChanged>().Each(x => { x.PropertyChanged -= OnChildPropertyChanged; } );

                    // add new items to the owner list
                    args.NewItems.OfType<T>().Each(AssignOwner);

                    // add listeners for each new collection item that implements INotifyPropertyChanged
					args.NewItems.OfType<INotifyPropertyChanged>().Each(x => { x.PropertyChanged += OnChildPropertyChanged; } );
                    break;
                case NotifyCollectionChangedAction.Reset:
                    // Clear raises Reset without OldItems; ClearItems releases those children itself.
                    if (args.OldItems == null)
                    {
                        break;
                    }

                    // remove old items from the owner list
                    args.OldItems.OfType<T>().Each(_clearOwner);

                    // remove listeners for each old collection item that implements INotifyPropertyChanged
					args.OldItems.OfType<INotifyPropertyChanged>().Each(x => { x.PropertyChanged -= OnChildPropertyChanged; } );
                    break;
                default:
                    break;
            }
        }

        private void OnChildPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            // AssignUniqueName sets Name again, which raises PropertyChanged for the same child.
            // Without this guard the handler would run again on itself.
            if ((object)_changingChild == sender) // prevent feedback infinite loop
            {
                return;
            }

            if (!(sender is T))
            {
                return; // not sure what changed, but let's abort if it's not a T
            }

            var child = (T)sender;

            if (String.Equals(propertyChangedEventArgs.PropertyName, "Name", StringComparison.OrdinalIgnoreCase))
            {
                // OldName is saved before renaming and restored afterwards, so subscribers see the
                // name from before the user's change and not the automatic rename.
                var oldName = child.OldName;

                // avoid ourselves
                _changingChild = child;
                child.AssignUniqueName(this.Where(x => (object)x != (object)child));
                child.OldName = oldName;

                // clear infinite loop guard
                _changingChild = default(T);

                // broadcast name change to the world
                ElementNameChanged.Raise(this, new ElementNameChangedEventArgs<T>(child));
            }
        }

        protected override void ClearItems()
        {
            var oldItems = this.ToList();
            base.ClearItems();
            oldItems.Each(_clearOwner);
            oldItems.OfType<INotifyPropertyChanged>().Each(x => { x.PropertyChanged -= OnChildPropertyChanged; } );
        }

        private void AssignOwner(T component)
        {
            // allow the owner to assign itself
            _assignOwner(component);

            // Other items already in the list are compared, because the new item is already in the
            // collection when Add is raised.
            component.AssignUniqueName(this.Where(x => (object)x != (object)component));

            var testElement = component as ITestElement;
            if (testElement == null)
            {
                return;
            }

            testElement.AssignDefaultResourceKeys();
        }
    }
}
