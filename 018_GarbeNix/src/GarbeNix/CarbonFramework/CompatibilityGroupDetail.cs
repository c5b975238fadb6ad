/*
 * Pairs a compatibility group's Guid with a descriptive name, both fixed after construction.
 */
using System;

namespace GarbeNix.CarbonFramework {
    public class CompatibilityGroupDetail {
        public CompatibilityGroupDetail(Guid compatibilityGroupId, string descriptiveName) {

            // An empty name is rejected too, yet still reported as ArgumentNullException.
            if(string.IsNullOrEmpty(descriptiveName)) {
                throw new ArgumentNullException("descriptiveName");
            }

            DescriptiveName = descriptiveName;
            CompatibilityGroupId = compatibilityGroupId;
        }

        public Guid CompatibilityGroupId { get; private set; }

        public string DescriptiveName { get; private set; }
    }
}
