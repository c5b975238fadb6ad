/*
 * Identifies a test object either by numeric Id or by Guid, one per constructor.
 */
using System;

namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class ObjectIdentifier
    {
        public ObjectIdentifier(long id)
        {
            Id = id;
        }

        public ObjectIdentifier(Guid uniqueId)
        {
            UniqueId = uniqueId;
        }

        /// <summary>
        /// A null model never matches. The key the constructor did not set keeps its default, 0 or
        /// Guid.Empty, and is still compared.
        /// </summary>
        public bool Matches(TestObjectModel model)
        {
            return model?.Id == Id || model?.TestObjectUniqueId == UniqueId;
        }

        public long Id { get; }
        public Guid UniqueId { get; }
    }
}
