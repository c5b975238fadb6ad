/*
 * Models one node of a tree of SSAS objects that can be displayed and selected. A node's children
 * come from a selector delegate called once at construction and are sorted by Name. Each child
 * gets this node as Parent, so the tree is built from the leaves up and stays fixed afterwards.
 * Path joins Ids from the root down. IsSelected raises PropertyChanged on change so bound views
 * track selection.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Ssas.Enums;

namespace GarbeNix.LegiTest.Ssas.Helpers
{
    public class SsasItem : INotifyPropertyChanged
    {
        private bool _isSelected;
        private readonly string _name;
        private readonly string _id;
        private SsasItem _parent;
        private readonly IEnumerable<SsasItem> _children;

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is valid.")]
        public SsasItem(string name, Func<IEnumerable<SsasItem>> childrenSelector, SsasItemType itemType)
        {
            ItemType = itemType;
            _name = name;

            if (childrenSelector != null)
            {
                // The selector runs once here and its result is copied into a list ordered by
                // Name. With a null selector, Children stays null rather than empty.
                _children = new List<SsasItem>(childrenSelector().OrderBy(x => x.Name));
                // Parent has a private setter, so this is the only place a child gets its parent.
                Children.Each(x => x.Parent = this);
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is valid.")]
        public SsasItem(ICarbonObject component, Func<IEnumerable<SsasItem>> childrenSelector, SsasItemType itemType, bool isPre1200Compatibility)
            : this(component?.ObjectName, childrenSelector, itemType)
        {
            // The chained constructor has already run with a null name, including the children
            // selector, before this check throws.
            if (component == null)
            {
                throw new ArgumentNullException(nameof(component));
            }

            // Pre-1200 items take their Id from the component's "ID" property and keep a null Id
            // if that property is absent. Otherwise the Id equals the object name.
            if (isPre1200Compatibility)
            {
                string id;
                if (component.Properties.TryGetString("ID", out id))
                {
                    _id = id;
                }
            }
            else
            {
                _id = component.ObjectName;
            }

            IsPre1200Compatibility = isPre1200Compatibility;
        }

        public bool IsSelectable { get; set; }

        public bool IsSelected
        {
            get
            {
                return _isSelected;
            }
            set
            {
                // Assigning the current value raises nothing, so bindings that write back the same
                // value cause no repeated notifications.
                if (_isSelected == value)
                {
                    return;
                }

                _isSelected = value;
                // This string must match the property name for bindings to refresh.
                RaisePropertyChanged("IsSelected");
            }
        }

        public string Name
        {
            get
            {
                return _name;
            }
        }

        public string Id
        {
            get
            {
                return _id;
            }
        }

        public bool IsPre1200Compatibility { get; private set; }

        public SsasItem Parent
        {
            get
            {
                return _parent;
            }
            private set
            {
                _parent = value;
            }
        }

        public SsasItemType ItemType { get; private set; }

        public IEnumerable<SsasItem> Children
        {
            get
            {
                return _children;
            }
        }

        public string Path
        {
            get
            {
                // The root returns its own Id, which may be null. Below the root the Ids are
                // joined recursively: a database with Id "Sales" over a cube with Id "C1" gives
                // "Sales/C1", and a null Id concatenates as an empty segment.
                if (Parent == null)
                {
                    return Id;
                }

                return Parent.Path + @"/" + Id;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises the property changed event.
        /// </summary>
        /// <param name="propertyName">Name of the property that changed.</param>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is an event raiser.")]
        protected virtual void RaisePropertyChanged(string propertyName)
        {
            // The event goes out through the Raise helper from the common library, with this item
            // as sender.
            PropertyChanged.Raise(this, propertyName);
        }
    }
}
