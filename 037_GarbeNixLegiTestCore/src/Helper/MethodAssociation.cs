/*
 * Holds an immutable GUID and name pair; the constructor throws ArgumentNullException for a null
 * or empty name but accepts any GUID, including Guid.Empty.
 */
using System;

namespace GarbeNix.LegiTest.Core.Helper
{
    public class MethodAssociation
    {
        public MethodAssociation(Guid uniqueId, string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            this.UniqueId = uniqueId;
            this.Name = name;
        }

        public Guid UniqueId { get; private set; }

        public string Name { get; private set; }
    }
}
