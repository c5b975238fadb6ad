using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a pair of comparison objects.
    /// </summary>
    public interface ICarbonComparisonPair : ICollection<ICarbonComparisonPair>
    {
        /// <summary>
        /// Gets or sets the content state of the pair's children.
        /// </summary>
        ChildContentStates ContentState { get; set; }

        /// <summary>
        /// Gets the exclusive pair state.
        /// </summary>
        PairState ExclusiveState { get; }

        /// <summary>
        /// Gets the left carbon object.
        /// </summary>
        ICarbonObject LeftObject { get; }

        /// <summary>
        /// Name of the left object, shown alongside the right name when a pair matches objects from
        /// both sources.
        /// </summary>
        string LeftObjectName { get; }

        /// <summary>
        /// Gets the object name.
        /// </summary>
        string ObjectName { get; }

        /// <summary>
        /// Type name of the objects in this pair.
        /// </summary>
        string ObjectTypeName { get; }

        /// <summary>
        /// Gets the parent comparison pair relation.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Parent reference needs to be settable to avoid internal casting on each add.")]
        ICarbonComparisonPair Parent { get; set; }

        /// <summary>
        /// Gets the comparison pair's property comparisons.
        /// </summary>
        IEnumerable<ICarbonPropertyComparisonPair> Properties { get; }

        /// <summary>
        /// Gets the comparison pair's comparison references.
        /// </summary>
        IEnumerable<ICarbonReferenceComparisonPair> References { get; }

        /// <summary>
        /// Gets the right object.
        /// </summary>
        ICarbonObject RightObject { get; }

        /// <summary>
        /// Name of the right object; for a left-only pair there is no right object to take it from.
        /// </summary>
        string RightObjectName { get; }

        /// <summary>
        /// Gets the pair state.
        /// </summary>
        PairState State { get; }

        /// <summary>
        /// Flags choosing which kinds of children are shown; compare against ContentState to decide
        /// what a group displays.
        /// </summary>
        ChildContentStates VisibilityMask { get; set; }

        /// <summary>
        /// Walks the Parent chain up to the pair that has no parent.
        /// </summary>
        ICarbonComparisonPair FindRoot();
    }
}
