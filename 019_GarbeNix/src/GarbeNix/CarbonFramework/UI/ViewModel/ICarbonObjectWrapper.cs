using System.Collections.ObjectModel;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
    /// <summary>
    /// Represents a wrapper for an ICarbonComparisonPair instance.
    /// </summary>
    public interface ICarbonObjectWrapper
    {
        /// <summary>
        /// Gets the children.
        /// </summary>
        /// <value>
        /// The children.
        /// </value>
        ObservableCollection<ICarbonObjectWrapper> Children { get; }

        /// <summary>
        /// Gets a value indicating whether this instance has children that do not equal.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance has children that do not equal; otherwise, <c>false</c>.
        /// </value>
        bool IsEqualButIncludesNotEqualChildren { get; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is expanded.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is expanded; otherwise, <c>false</c>.
        /// </value>
        bool IsExpanded { get; set; }

        /// <summary>
        /// Gets the key.
        /// </summary>
        /// <value>
        /// The key.
        /// </value>
        string Key { get; }

        /// <summary>
        /// Gets the name of the left side of the object.
        /// </summary>
        /// <value>
        /// The name of the left side of the object.
        /// </value>
        string LeftName { get; }

        /// <summary>
        /// Gets the name of the object's runtime type.
        /// </summary>
        /// <value>
        /// The name of the object's runtime type.
        /// </value>
        string ObjectTypeName { get; }

        /// <summary>
        /// Gets the property pair, if this instance represents a property.
        /// </summary>
        /// <value>
        /// The property.
        /// </value>
        ICarbonPropertyComparisonPair Property { get; }

        /// <summary>
        /// Gets the property key.
        /// </summary>
        /// <value>
        /// The property key.
        /// </value>
        string PropertyKey { get; }

        /// <summary>
        /// Gets the name of the right side of the object.
        /// </summary>
        /// <value>
        /// The name of the right side of the object.
        /// </value>
        string RightName { get; }

        /// <summary>
        /// Gets the state of this object.
        /// </summary>
        /// <value>
        /// The state.
        /// </value>
        PairState State { get; }
    }
}
