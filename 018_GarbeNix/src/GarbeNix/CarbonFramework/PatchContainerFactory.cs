using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides methods for creating patch containers.
    /// </summary>
    public static class PatchContainerFactory
    {
        #region methods

        /// <summary>
        /// Creates a carbon patch between the two carbon objects.
        /// </summary>
        /// <param name="left">The left object in the patch operation.</param>
        /// <param name="right">The right object in the patch operation.</param>
        /// <returns>The carbon patch between the specified objects.</returns>
        public static CarbonPatchContainer Create(ICarbonObject left, ICarbonObject right)
        {
            if (left == null)
                throw new ArgumentNullException("left");

            if (right == null)
                throw new ArgumentNullException("right");

            // A null patch means the two objects produced no patch, so no container is built and
            // no checksums are calculated.
            var container = PatchFactory.Create(left, right);

            if (container == null)
                return null;

            // Checksums of both sides are stored with the patch so a later apply can tell which
            // sides it was built from.
            return new CarbonPatchContainer(container, left.CalculateChecksum(), right.CalculateChecksum());
        }

        #endregion
    }
}
