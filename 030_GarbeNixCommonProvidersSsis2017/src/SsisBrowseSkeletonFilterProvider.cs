using System;
using System.Collections.Generic;
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssis2017
{
    /// <summary>
    /// Implementation of <see cref="BrowseSkeletonFilterProvider"/> that adds filters for filtering down easily searchable Ssis objects
    /// </summary>
    internal class SsisBrowseSkeletonFilterProvider : BrowseSkeletonFilterProvider
    {
        /// <summary>
        /// Initializes a new instance of <see cref="SsisBrowseSkeletonFilterProvider"/>
        /// </summary>
        /// <param name="typesToExclude">Types that should not be included in the results by default</param>
        public SsisBrowseSkeletonFilterProvider(IEnumerable<string> typesToExclude) : base(typesToExclude)
        {
            AddObjectFilterInternal("Microsoft.SqlServer.Dts.Runtime.ConnectionManagerItems");
            AddObjectFilterInternal("Microsoft.SqlServer.Dts.Runtime.ProjectParameters");
            AddObjectFilterInternal("Microsoft.SqlServer.Management.IntegrationServices.ValidationOperationCollection");
            AddObjectFilterInternal("Microsoft.SqlServer.Management.IntegrationServices.OperationCollection");
            AddObjectFilterInternal("Microsoft.SqlServer.Management.IntegrationServices.EnvironmentCollection");
        }

        /// <summary>
        /// Determines whether the supplied <see cref="ICarbonObject"/> should be included in the results (specifically resulting from Expansion)
        /// </summary>
        /// <param name="object">object of <see cref="ICarbonObject"/> to test inclusion in the results</param>
        /// <returns>boolean indicating whether the <see cref="ICarbonObject"/> object should be included in the result</returns>
        public override bool ShouldInclude(ICarbonObject @object)
        {
            // Children of a package are excluded before any other rule, so even a virtual SSIS
            // folder under a package is hidden.
            if (@object?.Parent != null && @object.Parent.ObjectType == "Microsoft.SqlServer.Dts.Runtime.Package")
            {
                return false;
            }

            // Virtual SSIS folders outside a package are always kept and skip the base check. A
            // null object falls through to the base.
            if (@object != null && @object.ObjectType == "Carbon.Virtual.Ssis.Folder")
            {
                return true;
            }

            return base.ShouldInclude(@object);
        }

        /// <summary>
        /// Determines whether the supplied <see cref="ICarbonObject"/> should be included in the results of a Search for an object
        /// </summary>
        /// <param name="objectTypeName">Object Type for the <paramref name="objectName"/> object</param>
        /// <param name="objectName">Name of the object being searched for</param>
        /// <param name="parent">object of <see cref="ICarbonObject"/> parent to test inclusion in the results</param>
        /// <returns>boolean indicating whether the <see cref="ICarbonObject"/> object should be included in the result</returns>
        public override bool ShouldIncludeObject(string objectTypeName, string objectName, ICarbonObject parent)
        {
            // Same ordering as ShouldInclude: a package parent outranks the folder rule.
            if (parent != null && parent.ObjectType == "Microsoft.SqlServer.Dts.Runtime.Package")
            {
                return false;
            }

            // Here the folder type matches ignoring case, whereas ShouldInclude compares it
            // case-sensitively.
            return string.Equals(objectTypeName, "Carbon.Virtual.Ssis.Folder", StringComparison.OrdinalIgnoreCase) || base.ShouldIncludeObject(objectTypeName, objectName, parent);
        }
    }
}
