using System.Collections.ObjectModel;
using System.Globalization;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Input Mapping Object
    /// </summary>
    public class InputMapping
    {
        Input _parent;
        Input _child;
        /// <summary>
        /// The collection is observable so a bound list view updates when mappings are added or
        /// removed.
        /// </summary>
        ObservableCollection<InputColumnMapping> _mappings;
        /// <summary>
        /// Initializes a new instance of the <see cref="InputMapping"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="child">The child.</param>
        /// <param name="mappingList">The mapping list.</param>
        public InputMapping(Input parent, Input child, ObservableCollection<InputColumnMapping> mappingList)
        {
            // Neither input is checked for null; ParentName, ChildName and Grouping throw if
            // either is missing.
            Parent = parent;
            Child = child;
            // The caller's collection is stored, not copied, so later changes to it show in this
            // mapping.
            MappingsList = mappingList;
        }
      
        /// <summary>
        /// Gets or sets the parent.
        /// </summary>
        /// <value>
        /// The parent.
        /// </value>
        public Input Parent
        {
            get { return _parent; }
            set { _parent = value; }
        }

        /// <summary>
        /// Gets or sets the child.
        /// </summary>
        /// <value>
        /// The child.
        /// </value>
        public Input Child
        {
            get { return _child; }
            set { _child = value; }
        }
        /// <summary>
        /// Gets the name of the parent.
        /// </summary>
        /// <value>
        /// The name of the parent.
        /// </value>
        public string ParentName { get { return Parent.Name; } }
        /// <summary>
        /// Gets the name of the child.
        /// </summary>
        /// <value>
        /// The name of the child.
        /// </value>
        public string ChildName { get { return Child.Name; } }
        /// <summary>
        /// Gets or sets the mappings list.
        /// </summary>
        /// <value>
        /// The mappings list.
        /// </value>
        public ObservableCollection<InputColumnMapping> MappingsList
        {
            get { return _mappings; }
            set { _mappings = value; }
        }
        /// <summary>
        /// Gets the grouping.
        /// </summary>
        /// <value>
        /// The grouping.
        /// </value>
        public string Grouping
        {
            // Invariant culture keeps the group key the same in every locale; for a parent named
            // Left and a child named Right the key is "Left->Right".
            get { return string.Format(CultureInfo.InvariantCulture, "{0}->{1}", Parent.Name, Child.Name); }

        }
    }
}
