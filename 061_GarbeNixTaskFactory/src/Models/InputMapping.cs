/*
 * Ties a parent input to a child input together with an observable list of column pairs.
 */
using System;
using System.Collections.ObjectModel;
using System.Globalization;

namespace GarbeNix.TaskFactory.Models
{
    public class InputMapping
    {
        public InputMapping(Input parent, Input child, ObservableCollection<InputColumnMapping> mappingList)
        {
            Parent = parent;
            Child = child;
            MappingsList = mappingList;
        }

        public Input Parent { get; set; }

        public Input Child { get; set; }

        public string ParentName
        {
            get { return Parent.Name; }
        }

        public string ChildName
        {
            get { return Child.Name; }
        }

        public ObservableCollection<InputColumnMapping> MappingsList { get; set; }

        /// <summary>
        /// Builds a label such as A-&gt;B from the parent name A and the child name B, formatted
        /// with the invariant culture. ParentName, ChildName and this label all throw if Parent or
        /// Child is null.
        /// </summary>
        public string Grouping
        {
            get
            {
                CultureInfo mci = CultureInfo.InvariantCulture;
                return String.Format(mci, "{0}->{1}", Parent.Name, Child.Name);
            }
        }
    }
}
