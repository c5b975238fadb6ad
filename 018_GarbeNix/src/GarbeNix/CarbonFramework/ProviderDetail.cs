using System;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    ///   Describes a provider and the group of providers it is compatible with.
    /// </summary>
    public class ProviderDetail
    {
        private string m_descriptiveName;

        /// <summary>
        /// Initializes a new instance of the ProviderDetail class.
        /// </summary>
        /// <param name="uniqueId">A unique ID so that each provider may be uniquely identified.</param>
        /// <param name="compatibilityGroupId">Used to group providers together and only compare providers that are in the same group.</param>
        /// <param name="descriptiveName">The name of this provider. This name will be used locally for many things and should not change between provider versions.</param>
        /// <exception cref="ArgumentNullException"><paramref name="descriptiveName"/> is <see langword="null"/>.</exception>
        public ProviderDetail(Guid uniqueId, Guid compatibilityGroupId, string descriptiveName)
        {
            // An empty name is rejected as well, and reported as null.
            if (String.IsNullOrEmpty(descriptiveName))
            {
                throw new ArgumentNullException("descriptiveName");
            }
            DescriptiveName = descriptiveName;
            CompatibilityGroupId = compatibilityGroupId;
            UniqueId = uniqueId;
        }

        /// <summary>
        /// Gets the GUID signifying the ID of the "providers" that are considered to be comparing/archiving the same type of data.
        /// </summary>
        public Guid CompatibilityGroupId { get; private set; }

        /// <summary>
        /// The name of this provider. This name will be used locally for many things and should not change between provider versions.
        /// </summary>
        public string DescriptiveName
        {
            get
            {
                return m_descriptiveName;
            }
            private set
            {
                m_descriptiveName = value;
            }
        }

        /// <summary>
        /// Gets the unique GUID signifying this version/instance of the provider.
        /// </summary>
        public Guid UniqueId { get; private set; }
    }
}
