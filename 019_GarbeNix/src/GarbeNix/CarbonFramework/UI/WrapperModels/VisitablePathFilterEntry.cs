namespace GarbeNix.CarbonFramework.UI.WrapperModels
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using GarbeNix.CarbonFramework;

    /// <summary>
    /// Encapsulation of data about a tree-node (path) when determining if an object is included in the query fitler or not.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Visitable", Justification="Is correct.")]
    public class VisitablePathFilterEntry : PathFilterEntry
    {

        #region Constructors (2) 
        /// <summary>
        /// Creates an instance of <see cref="VisitablePathFilterEntry"/> from the values of an existing filter entry.
        /// </summary>
        public VisitablePathFilterEntry(PathFilterEntry filterEntry) :
            base(ReadOrDefault(filterEntry, entry => entry.ObjectParentPath), ReadOrDefault(filterEntry, entry => entry.ObjectName), ReadOrDefault(filterEntry, entry => entry.ExclusionState))
        {
            // The base call runs before this body, so ReadOrDefault keeps it from throwing
            // NullReferenceException on a null entry; the null check here then still reports the
            // proper ArgumentNullException.
            if (filterEntry == null)
            {
                // Only reached after the base constructor has already run with default values.
                throw new ArgumentNullException("filterEntry");
            }
        }

        /// <summary>
        /// Creates instance of <see cref="VisitablePathFilterEntry"/> from a given CarbonObject.
        /// </summary>
        /// <param name="object">Carbon Object that the new instance is assigned.</param>
        public VisitablePathFilterEntry(ICarbonObject @object)
            : base(@object)
        {
        }
        #endregion 

        #region Public Properties (1) 
        /// <summary>
        /// Gets or sets a value indicating whether the current tree node has been visited for exclusion purposes.
        /// </summary>
        public bool HasBeenVisited { get; set; }

        #endregion Public Properties 

        #region Private Methods (1) 
        /// <summary>
        /// Lets a base-constructor argument be read from a possibly null entry, yielding default(T)
        /// instead, such as null for a path or name.
        /// </summary>
        private static T ReadOrDefault<T>(PathFilterEntry entry, Func<PathFilterEntry, T> selector)
        {
            if (entry == null)
            {
                return default(T);
            }
            return selector(entry);
        }
        #endregion Private Methods 
    } 
} 
