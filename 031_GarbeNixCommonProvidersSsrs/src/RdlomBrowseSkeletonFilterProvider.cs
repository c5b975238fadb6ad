using System.Collections.Generic;
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssrs
{
    /// <summary>
    /// RDL and RDLOM Browse Skeleton Filter Provider.
    /// </summary>
    public class RdlomBrowseSkeletonFilterProvider : BrowseSkeletonFilterProvider
    {
        /// <summary>Initializes a new instance of the <see cref="RdlomBrowseSkeletonFilterProvider"/> class.</summary>
        /// <param name="typesToExclude">Collection of types to exclude.</param>
        public RdlomBrowseSkeletonFilterProvider(IEnumerable<string> typesToExclude)
            : base(typesToExclude)
        {
        }

        /// <summary>
        /// Determines whether the specified object should be included.
        /// </summary>
        /// <param name="object">The object.</param>
        /// <returns>
        /// A value indicating whether the object should be included.
        /// </returns>
        public override bool ShouldInclude(ICarbonObject @object)
        {
            // A null object is always excluded, so the base class is never asked about it.
            if (@object == null)
            {
                return false;
            }

            // Nothing under a Report node is kept in the skeleton, whatever its type. Only the
            // report node itself can be shown.
            if (@object.Parent != null && @object.Parent.ObjectType == "Microsoft.ReportingServices.RdlObjectModel.Report")
            {
                return false;
            }

            return base.ShouldInclude(@object);
        }

        /// <summary>
        /// Determines whether the specified object should be included.
        /// </summary>
        /// <param name="objectTypeName">Name of the object type.</param>
        /// <param name="objectName">Name of the object.</param>
        /// <param name="parent">The parent.</param>
        /// <returns>
        /// A value indicating whether the object should be included.
        /// </returns>
        public override bool ShouldIncludeObject(string objectTypeName, string objectName, ICarbonObject parent)
        {
            // The same rule applies by name before an object exists. Children proposed under a
            // Report node are refused here.
            if (parent != null && parent.ObjectType == "Microsoft.ReportingServices.RdlObjectModel.Report")
            {
                return false;
            }

            return base.ShouldIncludeObject(objectTypeName, objectName, parent);
        }
    }
}
