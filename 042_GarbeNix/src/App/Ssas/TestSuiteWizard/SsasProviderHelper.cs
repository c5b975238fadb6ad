/*
 * Looks up one of three Ssas provider entries in CarbonProviderSetManager, trying Ssas2017 first,
 * then Ssas2016, then the plain Ssas entry, and reports whether any of them is registered.
 * CreateObjectReader takes the first entry found. It fills that entry's creation options with the
 * server name and a new SessionFilterProvider, then returns the ObjectReader of the provider set
 * it creates, or null when no entry exists. The filter can be narrowed to one database. Unless all
 * objects are wanted, PopulateFilter also loads it with a fixed list of full type names.
 * IsDatabaseTabular and IsDatabasePre1200 read ModelType and CompatibilityLevel from a database
 * object, taking them from its DatabaseProperties child when it has one. The class keeps no state,
 * so each member repeats its own registry or object lookups.
 */
namespace App.Ssas.TestSuiteWizard
{
    using System.Diagnostics.CodeAnalysis;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Options;

    /// <summary>
    /// Static and stateless, so its members can be called in any order. Nothing is cached: each
    /// property read and each CreateObjectReader call repeats its FindById lookups.
    /// </summary>
    internal static class SsasProviderHelper
    {
        /// <summary>
        /// True only when the Ssas2016 entry itself is registered. It ignores Ssas2017 and the
        /// plain Ssas entry, so it can be false while IsAvailable is true, for example when only
        /// the plain Ssas entry is present.
        /// </summary>
        public static bool Is2016Available =>
            CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssas2016.UniqueId) != null;

        /// <summary>
        /// Same test for the Ssas2017 entry alone. CreateObjectReader tries this entry first, so a
        /// true result here means that, with the registry unchanged, the 2017 entry is the one it
        /// will use even if Ssas2016 is also registered.
        /// </summary>
        public static bool Is2017Available =>
            CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssas2017.UniqueId) != null;

        /// <summary>
        /// True when any of the three entries is registered. The ?? chain tries the same order as
        /// CreateObjectReader and stops at the first non-null result. With Ssas2017 present only
        /// one lookup runs; with only the plain Ssas entry present all three run. A true result
        /// therefore means CreateObjectReader has an entry to use, as long as the registry has not
        /// changed in between.
        /// </summary>
        public static bool IsAvailable =>
            (CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssas2017.UniqueId) ??
            CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssas2016.UniqueId) ??
            CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssas.UniqueId)) != null;

        /// <summary>
        /// Builds a configured provider set for serverName and hands back only its ObjectReader. A
        /// non-blank databaseName narrows the filter to one database, and includeAllObjects false
        /// adds the type list from PopulateFilter. It returns null, without creating anything, when
        /// no Ssas entry is registered, so callers must test the result. Each call makes a new
        /// SessionFilterProvider, so filters from one call never carry into the next.
        /// </summary>
        public static IObjectReader CreateObjectReader(string serverName, string databaseName, bool includeAllObjects)
        {
            // Most specific entry first: Ssas2017, then Ssas2016, then the plain Ssas entry. If
            // both versioned entries are registered, the 2016 one is never used by this method.
            ICarbonProviderEntry entry = CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssas2017.UniqueId);
            if (entry == null)
            {
                // Reached only when the Ssas2017 lookup returned null.
                entry = CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssas2016.UniqueId);

                if (entry == null)
                {
                    // The plain Ssas entry is the last resort. It is looked up only after both
                    // versioned lookups have returned null.
                    entry = CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssas.UniqueId);
                }
            }

            // All three lookups failed. Returning here skips the option setup, so no option group
            // is touched, no filter is built and no provider set is created.
            if (entry == null)
            {
                return null;
            }

            // The option group belongs to whichever of the three entries was found. The settings
            // below are written into it and the same group is then passed to that entry's
            // CreateProviderSet.
            IOptionGroup options = entry.ExpectedCreationParameters;

            // serverName is stored without any check here, so a null or empty name is passed on to
            // the provider as given.
            options.StringOptions["Server"] = serverName;
            // One filter collects both the optional database entry and the optional type list. It
            // is attached to the options only after both steps have run.
            var filterProvider = new SessionFilterProvider();
            // Blank names count as no database: null, "" and "   " all skip the "/Databases"
            // entry, so the filter is not narrowed to any single database.
            if (!string.IsNullOrWhiteSpace(databaseName))
            {
                // This filter is keyed on the "/Databases" path with the given name, using
                // ExclusionState.Excluded and false. It narrows the reader to the one named
                // database. Its effect depends on how SessionFilterProvider combines path filters
                // with the type filters added by PopulateFilter.
                filterProvider.AddObjectFilter(
                    "/Databases",
                    databaseName,
                    ExclusionState.Excluded,
                    false);
            }

            // With includeAllObjects true the type list is skipped, so the filter holds at most
            // the database entry. With false, the 276 type entries from PopulateFilter are added
            // after the database entry, if there is one.
            if (!includeAllObjects)
            {
                PopulateFilter(filterProvider);
            }

            // The filter is attached even when empty. With includeAllObjects true and a blank
            // databaseName, a SessionFilterProvider with no entries is still set under
            // "FilterProvider". Both filter steps have to come before this line, because the
            // options are consumed by CreateProviderSet right after.
            options.ComposedOptions<IFilterProvider>()["FilterProvider"] = filterProvider;

            // Only the ObjectReader of the new provider set is returned. The provider set itself
            // is not kept anywhere in this class.
            return entry.CreateProviderSet(options).ObjectReader;
        }

        /// <summary>
        /// Reads ModelType from the database's "./DatabaseProperties" child when GetObjectByPath
        /// finds one, and otherwise from the database object itself. The test is C# string
        /// equality, which is ordinal and case-sensitive. "Tabular" gives true, while "tabular",
        /// "Multidimensional" or a null value give false. database must not be null, since
        /// GetObjectByPath is called on it directly.
        /// </summary>
        public static bool IsDatabaseTabular(ICarbonObject database)
        {
            ICarbonObject props = database.GetObjectByPath("./DatabaseProperties");
            return (props ?? database).Properties.GetString("ModelType") == "Tabular";
        }

        /// <summary>
        /// Uses the same child-or-self lookup as IsDatabaseTabular, reads CompatibilityLevel as an
        /// Int32 and tests it strictly below 1200. So 1100 and 1103 give true, while 1200 and 1400
        /// give false. The two methods each do their own GetObjectByPath call, so asking both
        /// questions costs two lookups.
        /// </summary>
        public static bool IsDatabasePre1200(ICarbonObject database)
        {
            ICarbonObject props = database.GetObjectByPath("./DatabaseProperties");
            return (props ?? database).Properties.GetInt32("CompatibilityLevel") < 1200;
        }

        /// <summary>
        /// Feeds filterProvider a fixed list of full type names, one AddObjectFilter call per name,
        /// each with false as the second argument. CreateObjectReader calls it only when
        /// includeAllObjects is false. Being internal, it can also apply the same list to any other
        /// IFilterProvider in the assembly. The attribute only silences code analysis rule CA1505
        /// for this long body and has no effect at run time.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode", Justification = "How do you simplify this?")]
        internal static void PopulateFilter(IFilterProvider filterProvider)
        {
            // There are 276 calls in all, sorted in ordinal order of the full name. For example,
            // "DataSourceViewCollection" sorts before "DatabasePermission" because "S" comes
            // before "b". Putting new names in their sorted place makes it easy to see whether a
            // type is already listed. The names are plain strings, so the compiler does not check
            // them against real types and a misspelt name still compiles.
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Account", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AccountCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Action", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ActionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Aggregation", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationAttribute", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationAttributeCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationDesign", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationDesignAttribute", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationDesignAttributeCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationDesignCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationDesignDimension", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationDesignDimensionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationDimension", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationDimensionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationInstance", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationInstanceAttribute", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationInstanceAttributeCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationInstanceCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationInstanceDimension", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationInstanceDimensionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationInstanceMeasure", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AggregationInstanceMeasureCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AlgorithmParameter", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AlgorithmParameterCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Annotation", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AssemblyCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AttributeBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AttributePermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AttributePermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AttributeRelationship", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AttributeRelationshipCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AttributeTranslation", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.AttributeTranslationCollection", false);
            // Binding and the many names ending in Binding further down are separate strings. Each
            // full name is added on its own, so every binding type that should be in the list
            // needs its own line.
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Binding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CalculatedMeasureBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CalculationProperty", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CalculationPropertyCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CalculationPropertyVisualizationProperties", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CellPermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CellPermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ColumnBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Command", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CommandCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ConnectionInfo", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeAttribute", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeAttributeBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeAttributeCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeDimension", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeDimensionBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeDimensionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeDimensionPermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeDimensionPermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeHierarchy", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubeHierarchyCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubePermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.CubePermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataItem", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataItemCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataSource", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataSourceCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataSourcePermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataSourcePermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataSourceView", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataSourceViewBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DataSourceViewCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DatabasePermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DatabasePermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DimensionAttribute", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DimensionAttributeCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DimensionAttributeVisualizationProperties", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DimensionBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DimensionPermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DimensionPermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DismissedValidationResultCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DismissedValidationRuleCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.DsvTableBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ErrorConfiguration", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ExpressionBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ExternalRoleMember", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ExternalRoleMemberCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.FoldingParameters", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Group", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.GroupCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Hierarchy", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.HierarchyCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.HierarchyVisualizationProperties", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ImpersonationInfo", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.IncrementalProcessingNotification", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.IncrementalProcessingNotificationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.InheritedBinding", false);
            // Kpi here and Tabular.KPI further down differ both in namespace and in letter case,
            // so they are two distinct strings and each has its own entry.
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Kpi", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.KpiCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Level", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.LevelCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MdxScript", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MdxScriptCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Measure", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MeasureBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MeasureCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MeasureGroup", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MeasureGroupBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MeasureGroupCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MeasureGroupDimension", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MeasureGroupDimensionBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MeasureGroupDimensionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningModel", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningModelCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningModelColumn", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningModelColumnCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningModelPermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningModelPermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningStructure", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningStructureCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningStructureColumn", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningStructureColumnCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningStructurePermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.MiningStructurePermissionCollection", false);
            // Partition and PartitionCollection here are not the same strings as Tabular.Partition
            // and Tabular.PartitionCollection below. An entry is exactly its full name, namespace
            // included.
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Partition", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PartitionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Perspective", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveAction", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveActionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveAttribute", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveAttributeCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveCalculation", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveCalculationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveDimension", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveDimensionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveHierarchy", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveHierarchyCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveKpi", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveKpiCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveMeasure", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveMeasureCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveMeasureGroup", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.PerspectiveMeasureGroupCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ProactiveCaching", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ProactiveCachingBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ProactiveCachingIncrementalProcessingBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ProactiveCachingInheritedBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ProactiveCachingQueryBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ProactiveCachingTablesBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.QueryBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.QueryNotification", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.QueryNotificationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Relationship", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RelationshipCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RelationshipEnd", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RelationshipEndAttribute", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RelationshipEndAttributeCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RelationshipEndVisualizationProperties", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Role", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RoleCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RoleMember", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RoleMemberCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RowBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.RowNumberBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ServerProperty", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.ServerPropertyCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.SessionTrace", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TableBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TableNotification", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TableNotificationCollection", false);
            // The Microsoft.AnalysisServices.Tabular names start here, 68 of them. In ordinal
            // order "Tabular.Annotation" falls after "TableNotificationCollection" because "l"
            // sorts before "u". It also comes before "TabularBinding" because "." sorts before any
            // letter, which is why the plain Microsoft.AnalysisServices list resumes after this
            // block.
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Annotation", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.AttributeHierarchy", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.CalculatedColumn", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.CalculatedPartitionSource", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.CalculatedTableColumn", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Column", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ColumnCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Culture", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.CultureAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.CultureCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.DataColumn", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.DataSource", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.DataSourceAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.DataSourceCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ExternalModelRoleMember", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Hierarchy", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.HierarchyAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.HierarchyCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.KPI", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.KPIAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Level", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.LevelAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.LevelCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.LinguisticMetadata", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.LinguisticMetadataAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Measure", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.MeasureAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.MeasureCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.MetadataObject", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ModelAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ModelRole", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ModelRoleCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ModelRoleMember", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ModelRoleMemberCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ObjectTranslation", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ObjectTranslationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Partition", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PartitionAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PartitionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PartitionSource", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Perspective", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveColumn", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveColumnAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveColumnCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveHierarchy", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveHierarchyAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveHierarchyCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveMeasure", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveMeasureAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveMeasureCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveTable", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveTableAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.PerspectiveTableCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.ProviderDataSource", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.QueryPartitionSource", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.Relationship", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.RelationshipAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.RelationshipCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.RowNumberColumn", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.SingleColumnRelationship", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.TableAnnotationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.TablePermission", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.TablePermissionCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember", false);
            // These eleven names finish the Microsoft.AnalysisServices namespace. They sort after
            // every "Tabular." name because "B", "i", "r" and "s" all come after ".".
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TabularBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TimeAttributeBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TimeBinding", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Trace", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TraceCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TraceColumnCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TraceEvent", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TraceEventCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.Translation", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.TranslationCollection", false);
            filterProvider.AddObjectFilter("Microsoft.AnalysisServices.UserDefinedGroupBinding", false);
            // From here on the names are framework types outside Microsoft.AnalysisServices, 30 in
            // all, from System.Collections, System.Data, System.Globalization and System.Text.
            // They follow the Microsoft names because "S" sorts after "M".
            filterProvider.AddObjectFilter("System.Collections.ICollection", false);
            filterProvider.AddObjectFilter("System.Collections.Specialized.ListDictionary", false);
            filterProvider.AddObjectFilter("System.Collections.Specialized.StringCollection", false);
            // Element types and their collection types are listed side by side, for example
            // DataRow and DataRowCollection, because each full name is added as its own entry.
            filterProvider.AddObjectFilter("System.Data.Constraint", false);
            filterProvider.AddObjectFilter("System.Data.ConstraintCollection", false);
            filterProvider.AddObjectFilter("System.Data.DataColumn", false);
            filterProvider.AddObjectFilter("System.Data.DataColumnCollection", false);
            filterProvider.AddObjectFilter("System.Data.DataRelation", false);
            filterProvider.AddObjectFilter("System.Data.DataRelationCollection", false);
            filterProvider.AddObjectFilter("System.Data.DataRow", false);
            filterProvider.AddObjectFilter("System.Data.DataRowCollection", false);
            filterProvider.AddObjectFilter("System.Data.DataRowView", false);
            filterProvider.AddObjectFilter("System.Data.DataSet", false);
            filterProvider.AddObjectFilter("System.Data.DataTable", false);
            filterProvider.AddObjectFilter("System.Data.DataTableCollection", false);
            filterProvider.AddObjectFilter("System.Data.DataView", false);
            filterProvider.AddObjectFilter("System.Data.DataViewManager", false);
            filterProvider.AddObjectFilter("System.Data.DataViewSetting", false);
            filterProvider.AddObjectFilter("System.Data.DataViewSettingCollection", false);
            filterProvider.AddObjectFilter("System.Data.ForeignKeyConstraint", false);
            filterProvider.AddObjectFilter("System.Data.PropertyCollection", false);
            filterProvider.AddObjectFilter("System.Data.UniqueConstraint", false);
            // The System.Globalization names are added with the same false argument as every other
            // entry. No entry in this method passes true.
            filterProvider.AddObjectFilter("System.Globalization.Calendar", false);
            filterProvider.AddObjectFilter("System.Globalization.CultureInfo", false);
            filterProvider.AddObjectFilter("System.Globalization.DateTimeFormatInfo", false);
            filterProvider.AddObjectFilter("System.Globalization.NumberFormatInfo", false);
            filterProvider.AddObjectFilter("System.Globalization.TextInfo", false);
            // These three System.Text names end the list. When called from CreateObjectReader,
            // this whole list is added after the database path filter, so that entry is always the
            // first AddObjectFilter call on the shared filterProvider.
            filterProvider.AddObjectFilter("System.Text.DecoderFallback", false);
            filterProvider.AddObjectFilter("System.Text.EncoderFallback", false);
            filterProvider.AddObjectFilter("System.Text.Encoding", false);
        }
    }
}
