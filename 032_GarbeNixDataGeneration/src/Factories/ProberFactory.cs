using System;
using GarbeNix.DataGeneration.Contracts;

namespace GarbeNix.DataGeneration.Factories
{
    /// <summary>
    /// A factory for creating new instances of <see cref="IProber"/>.
    /// </summary>
    internal class ProberFactory : IProberFactory
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProberFactory"/> class.
        /// </summary>
        /// <param name="create">A routine for creating a new instance of the associated prober.</param>
        /// <param name="uniqueTypeId">An id representing the type of prober created.</param>
        /// <param name="name">The user-friendly name of the prober created.</param>
        /// <param name="compatibleType">The specific type that the prober is compatible with.</param>
        public ProberFactory(Func<IProber> create, Guid uniqueTypeId, string name, Type compatibleType)
        {
            // Create and compatibleType must not be null, and name must have visible text; a blank
            // name throws ArgumentNullException even when it is not null.
            if (create == null)
            {
                throw new ArgumentNullException("create");
            }

            if (compatibleType == null)
            {
                throw new ArgumentNullException("compatibleType");
            }

            if (string.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentNullException("name");
            }

            Create = create;
            // UniqueTypeId is not checked, so Guid.Empty is accepted.
            UniqueTypeId = uniqueTypeId;
            Name = name;
            CompatibleType = compatibleType;
        }

        /// <summary>
        /// Gets the routine that creates a new <see cref="IProber" />.
        /// </summary>
        public Func<IProber> Create { get; private set; }

        /// <summary>
        /// Specifies a value by which this instance of <see cref="IProber" /> should be identified by another instance
        /// of a different type.
        /// </summary>
        public Guid UniqueTypeId { get; private set; }

        /// <summary>
        /// The descriptive name of the prober.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Gets the specific type that the prober is compatible with.
        /// </summary>
        public Type CompatibleType { get; private set; }
    }
}
