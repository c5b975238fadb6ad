/*
 * Supplies a fixed list of Analysis Services and System types that the dynamic browse tree should
 * leave out. Ssas2012CarbonProviderEntry.GetDynamicBrowseSkeleton adds the FullName of each entry
 * to the excluded-type set it is given. It then passes that set to SsasReader.ReadBrowseRoot,
 * which hands it on to AmoServer.ReadDynamicNodes. This list is separate from the
 * AmoTypeListExclusions list, which FilterableTypes matches by DisplayName rather than by full
 * name. Most entries are Microsoft.AnalysisServices collection types, alongside single objects
 * such as ConnectionInfo, ProactiveCaching and SessionTrace, and the System types DataSet and
 * StringCollection.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012
{
    /// <summary>
    /// Holds no state; the exclusion data exists only inside GetTypes, so adding or removing a type
    /// means editing the initializer below.
    /// </summary>
    internal static class BrowseSkeletonTypeExclusionListProvider
    {
        /// <summary>
        /// Builds a new list on every call, so a caller that changes the returned list does not
        /// affect later calls. The shown caller reads only the second string, the full type name.
        /// That name must be spelled exactly as the excluded-set consumer expects. The first string
        /// is a short display name that the shown caller never reads. Calling this more than once
        /// against the same ISet is harmless, because adding a name that is already present leaves
        /// the set unchanged.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate.")]
        public static IList<TypeDescriptor> GetTypes()
        {
// ReSharper disable CollectionNeverUpdated.Local
            return new List<TypeDescriptor>
// ReSharper restore CollectionNeverUpdated.Local
                       {
                           new TypeDescriptor("AccountCollection", "Microsoft.AnalysisServices.AccountCollection"),
                           new TypeDescriptor("ActionCollection", "Microsoft.AnalysisServices.ActionCollection"),
                           new TypeDescriptor("AggregationDesignCollection", "Microsoft.AnalysisServices.AggregationDesignCollection"),
                           new TypeDescriptor("AlgorithmParameterCollection", "Microsoft.AnalysisServices.AlgorithmParameterCollection"),
                           new TypeDescriptor("AnnotationCollection", "Microsoft.AnalysisServices.AnnotationCollection"),
                           new TypeDescriptor("ConnectionInfo", "Microsoft.AnalysisServices.ConnectionInfo"),
                           new TypeDescriptor("CubeDimensionCollection", "Microsoft.AnalysisServices.CubeDimensionCollection"),
                           new TypeDescriptor("CubePermissionCollection", "Microsoft.AnalysisServices.CubePermissionCollection"),
                           new TypeDescriptor("DataSet", "System.Data.DataSet"),
                           new TypeDescriptor("DataSourcePermissionCollection", "Microsoft.AnalysisServices.DataSourcePermissionCollection"),
                           new TypeDescriptor("DataSourceViewBinding", "Microsoft.AnalysisServices.DataSourceViewBinding"),
                           new TypeDescriptor("DatabasePermissionCollection", "Microsoft.AnalysisServices.DatabasePermissionCollection"),
                           new TypeDescriptor("DimensionAttribute", "Microsoft.AnalysisServices.DimensionAttribute"),
                           new TypeDescriptor("DimensionAttributeCollection", "Microsoft.AnalysisServices.DimensionAttributeCollection"),
                           new TypeDescriptor("DimensionPermissionCollection", "Microsoft.AnalysisServices.DimensionPermissionCollection"),
                           new TypeDescriptor("DismissedValidationResultCollection", "Microsoft.AnalysisServices.DismissedValidationResultCollection"),
                           new TypeDescriptor("DismissedValidationRuleCollection", "Microsoft.AnalysisServices.DismissedValidationRuleCollection"),
                           new TypeDescriptor("ErrorConfiguration", "Microsoft.AnalysisServices.ErrorConfiguration"),
                           new TypeDescriptor("HierarchyCollection", "Microsoft.AnalysisServices.HierarchyCollection"),
                           new TypeDescriptor("ImpersonationInfo", "Microsoft.AnalysisServices.ImpersonationInfo"),
                           new TypeDescriptor("KpiCollection", "Microsoft.AnalysisServices.KpiCollection"),
                           new TypeDescriptor("MdxScript", "Microsoft.AnalysisServices.MdxScript"),
                           new TypeDescriptor("MdxScriptCollection", "Microsoft.AnalysisServices.MdxScriptCollection"),
                           new TypeDescriptor("MeasureCollection", "Microsoft.AnalysisServices.MeasureCollection"),
                           new TypeDescriptor("MeasureGroupDimensionCollection", "Microsoft.AnalysisServices.MeasureGroupDimensionCollection"),
                           new TypeDescriptor("MiningModelColumnCollection", "Microsoft.AnalysisServices.MiningModelColumnCollection"),
                           new TypeDescriptor("MiningModelPermissionCollection", "Microsoft.AnalysisServices.MiningModelPermissionCollection"),
                           new TypeDescriptor("MiningStructureColumnCollection", "Microsoft.AnalysisServices.MiningStructureColumnCollection"),
                           new TypeDescriptor("MiningStructurePermissionCollection", "Microsoft.AnalysisServices.MiningStructurePermissionCollection"),
                           new TypeDescriptor("ModelComponentCollection", "Microsoft.AnalysisServices.ModelComponentCollection"),
                           new TypeDescriptor("PartitionCollection", "Microsoft.AnalysisServices.PartitionCollection"),
                           new TypeDescriptor("PerspectiveCollection", "Microsoft.AnalysisServices.PerspectiveCollection"),
                           new TypeDescriptor("ProactiveCaching", "Microsoft.AnalysisServices.ProactiveCaching"),
                           new TypeDescriptor("RelationshipCollection", "Microsoft.AnalysisServices.RelationshipCollection"),
                           new TypeDescriptor("RoleCollection", "Microsoft.AnalysisServices.RoleCollection"),
                           new TypeDescriptor("RoleMemberCollection", "Microsoft.AnalysisServices.RoleMemberCollection"),
                           new TypeDescriptor("ServerPropertyCollection", "Microsoft.AnalysisServices.ServerPropertyCollection"),
                           new TypeDescriptor("SessionTrace", "Microsoft.AnalysisServices.SessionTrace"),
                           new TypeDescriptor("StringCollection", "System.Collections.Specialized.StringCollection"),
                           new TypeDescriptor("TraceCollection", "Microsoft.AnalysisServices.TraceCollection"),
                           new TypeDescriptor("TranslationCollection", "Microsoft.AnalysisServices.TranslationCollection")
                       };
        }
    }
}
