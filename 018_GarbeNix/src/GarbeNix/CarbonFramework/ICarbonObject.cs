using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Names, keys and type names here are identifiers, not user text, so they are marked as not
    /// localizable.
    /// </summary>
    [Localizable(false)]
    public interface ICarbonObject : ICollection<ICarbonObject>, ICarbonObjectNameTree
    {
        /// <remarks>
        /// There is no guarantee that the order of the properties will be preserved.
        /// </remarks>
        ICarbonPropertySet MetaProperties { get; }

        /// <summary>
        /// Gets or sets the carbon object's parent.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Parent reference needs to be settable to avoid internal casting on each add.")]
        ICarbonObject Parent { get; set; }

        /// <summary>
        /// Gets the carbon object's properties.
        /// </summary>
        /// <remarks>
        /// There is no guarantee that the order of the properties will be preserved.
        /// </remarks>
        ICarbonPropertySet Properties { get; }

        /// <summary>
        /// References from this object to other objects in the tree; these are separate from the
        /// child collection.
        /// </summary>
        IEnumerable<ICarbonObjectReference> References { get; }

        /// <summary>
        /// Adds the child only when it is not null, so a converter that returns null can be passed
        /// straight in.
        /// </summary>
        void AddIfNotNull(ICarbonObject child);

        /// <summary>
        /// Adds a reference that belongs to this object.
        /// </summary>
        void AddReference(ICarbonObjectReference reference);

        /// <summary>
        /// Calculates the checksum without a filter provider; the filtered overload with a null
        /// provider behaves the same way.
        /// </summary>
        long CalculateChecksum();

        /// <summary>
        /// Calculates the checksum for the object and all its children.
        /// </summary>
        /// <param name="filterProvider">
        /// The provider to use to create the checksum.
        /// If this is <c>null</c>, then it is the same as calling the overload without the
        /// provider.
        /// </param>
        /// <param name="propertiesOnly">
        /// Indicates whether or not to calculate based on properties only. If this is <c>true</c>,
        /// then reference information will not be used in the calculation.
        /// </param>
        /// <returns>The 64-bit checksum value based on the filter and the calculation mode.</returns>
        long CalculateChecksum(IFilterProvider filterProvider, bool propertiesOnly);

        /// <summary>
        /// Compresses the object's properties.
        /// </summary>
        void CompressProperties();

        /// <summary>
        /// Decompresses the object's properties.
        /// </summary>
        void DecompressProperties();

        /// <summary>
        /// Finds the top-level ancestor.
        /// </summary>
        /// <returns>The top-level ancestor.</returns>
        ICarbonObjectRoot FindRoot();

        /// <summary>
        /// Gets all the children of the current object, all children of those children, etc.
        /// </summary>
        /// <returns>All descendants of the current <see cref="ICarbonObject"/>, all the way down the object tree.</returns>
        /// <remarks>
        /// The descendant tree is not enumerated until this method is called, so write efficient code in the foreach loop.
        /// </remarks>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate here.")]
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Descendents", Justification = "Is correct.")]
        IEnumerable<ICarbonObject> GetAllDescendents();

        /// <summary>
        /// Gets all the children of the current object, all children of those children, etc.
        /// </summary>
        /// <param name="exclusionFilterProvider">An optional provider of exclusion filtering for the enumeration.</param>
        /// <returns>All descendants of the current <see cref="ICarbonObject"/>, all the way down the object tree.</returns>
        /// <remarks>
        /// The descendant tree is not enumerated until this method is called, so write efficient code in the foreach loop.
        /// </remarks>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Descendents", Justification = "Is correct.")]
        IEnumerable<ICarbonObject> GetAllDescendents(IFilterProvider exclusionFilterProvider);

        /// <summary>
        /// Gets the carbon object based on the path
        /// </summary>
        /// <param name="path">The indexed slashed path within a carbon object tree.</param>
        /// <returns>The object held at the path's location.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ByPath", Justification = "Not appropriate here.")]
        ICarbonObject GetObjectByPath(string path);

        /// <summary>
        /// Builds the indexed slashed path that GetObjectByPath takes, so the two must stay in
        /// step.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate here.")]
        string GetObjectPath();

        /// <summary>
        /// Determines whether the object has the specified object as an ancestor.
        /// </summary>
        /// <param name="child">The object to check for.</param>
        /// <returns><c>true</c> if the object is an ancestor; otherwise <c>false</c>.</returns>
        bool IsAncestorOf(ICarbonObject child);

        /// <summary>
        /// Removes the reference with this key; the key matches
        /// ICarbonObjectReference.ReferenceKey.
        /// </summary>
        void RemoveReference(string referenceKey);

        /// <summary>
        /// Returns the descendants that the given filter provider selects.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Descendents", Justification = "Is correct.")]
        IEnumerable<ICarbonObject> SelectDescendents(IFilterProvider filterProvider);

        /// <summary>
        /// Uniqueifies the object name by adding an instance count.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Uniqueify", Justification = "Is correct.")]
        void UniqueifyChildObjectNamesByIndex();

        /// <summary>
        /// Uniqueifies the object name by appending the unique extension.
        /// If the name is already unique, then no new identifier is added.
        /// </summary>
        /// <param name="uniqueExtension">The extension to make the object name unique.</param>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Uniqueify", Justification = "Is correct.")]
        void UniqueifyName(string uniqueExtension);
    }
}
