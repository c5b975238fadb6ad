/*
 * Keeps a fixed, in-memory catalogue of well-known metadata sources, built from hard-coded GUIDs
 * and localized resource strings. The private GUIDs at the top are shared by three nested static
 * classes. CompatibilityGroups holds one detail object per group. Paths maps query-path strings to
 * the group they apply to. Providers holds one detail object per provider, where several providers
 * can share one group id. Callers either enumerate these lists or look entries up by GUID, and the
 * group ids tie the three lists together.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using CarbonComparison;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Holds only static state, so every caller sees the same detail instances; the nested classes
    /// read the GUIDs below, so these are initialized before any nested field that uses them.
    /// </summary>
    public static class WellKnownRegister
    {
        /// <summary>
        /// Each source comes as a pair: a compatibility-group id, which Paths and
        /// CompatibilityGroups key on, and a unique id, which Providers.For matches on. Changing
        /// either value changes what existing lookups by that GUID return.
        /// </summary>
        private static readonly Guid DocxPressCompatibilityGroupId = new Guid("53B2A59C-072E-47D7-BE74-D43D24F1A1EA");
        private static readonly Guid DocxPressUniqueId = new Guid("604FA034-0793-44FE-80A8-708578BB73FE");

        private static readonly Guid FlatFileCompatibilityGroupId = new Guid("F02402D9-7112-4E09-8276-7BEC24FBC3A6");
        private static readonly Guid FlatFileUniqueId = new Guid("74D24A24-64A7-4068-810B-7512E06A55F7");

        private static readonly Guid HiveCompatibilityGroupId = new Guid("B962ED7F-5FB1-4E2B-A373-E28FC6EF514B");
        private static readonly Guid HiveUniqueId = new Guid("9D821247-2F43-44BF-9844-7C36B87664AB");

        private static readonly Guid InformaticaCompatibilityGroupId = new Guid("229155CA-5DB6-4B7D-807D-8BAD48B93A83");
        private static readonly Guid InformaticaUniqueId = new Guid("9DF61D27-FE30-4D92-B170-34B51ACB6057");

        private static readonly Guid OpenXmlCompatibilityGroupId = new Guid("E32EB180-042B-4486-8F7B-5FD8D1559F54");
        private static readonly Guid OpenXmlUniqueId = new Guid("5E64C662-E5E0-4308-89D9-BFB9EF113D55");

        private static readonly Guid OracleCompatibilityGroupId = new Guid("38D973DB-3A58-493C-9AEF-2667B82BDDA7");
        private static readonly Guid OracleUniqueId = new Guid("E3893286-1E4B-47F6-82AB-F2A0C8CC9E63");

        /// <summary>
        /// The SQL Server group id is the one used by all fourteen SQL entries in Paths and by the
        /// SqlServer provider and group.
        /// </summary>
        private static readonly Guid SqlCompatibilityGroupId = new Guid("6FDB088C-52B7-4B8B-8676-0DD30607B97E");
        private static readonly Guid SqlServerUniqueId = new Guid("44D22E62-B333-4CAB-9933-6E6A34FDE515");

        /// <summary>
        /// SSAS has one group id but three provider ids, so the three SSAS providers all map to one
        /// group and to the same SSAS path entries.
        /// </summary>
        private static readonly Guid Ssas2016UniqueId = new Guid("D89E252F-0399-4B7B-AD8C-14089B3FE996");
        private static readonly Guid Ssas2017UniqueId = new Guid("9F813825-E933-4A52-AE2E-928AB36B964E");
        private static readonly Guid SsasCompatibilityGroupId = new Guid("D28DDF64-F3A1-4F13-A9D3-2A83ED0E5E23");
        private static readonly Guid SsasUniqueId = new Guid("96AE823B-3BFD-4749-BA04-B9AACEEEFE65");

        /// <summary>
        /// Guid parsing ignores case, so the lower-case spellings here are equal to the same digits
        /// in upper case; only the hex digits matter when comparing.
        /// </summary>
        private static readonly Guid Ssis2005UniqueId = new Guid("1947d951-97d6-47c4-acf9-0a64607a2c55");
        private static readonly Guid Ssis2008UniqueId = new Guid("007916d8-fc19-463a-a0ec-493cb95647fe");
        private static readonly Guid Ssis2012UniqueId = new Guid("9dc9be09-ce34-4d09-8091-09d7a4e6f933");
        private static readonly Guid Ssis2014UniqueId = new Guid("d67458bd-1752-4f3e-8fd8-8e1b9f82fa68");
        private static readonly Guid Ssis2016UniqueId = new Guid("7A80111A-85A6-4205-9159-DF61EE1893B6");
        private static readonly Guid Ssis2017UniqueId = new Guid("D9E63796-8A7F-4705-B27B-8B9DD22D4FD8");
        /// <summary>
        /// The six SSIS provider ids above all point at this single group id.
        /// </summary>
        private static readonly Guid SsisCompatibilityGroupId = new Guid("0a6790d9-4817-47f3-9b4d-198b69b263d7");

        private static readonly Guid SsrsCompatibilityGroupId = new Guid("0281EB6E-ADA1-4F5A-BB7D-09464C8EA1FA");
        private static readonly Guid SsrsUniqueId = new Guid("FCB4F1BB-DD62-41D6-B196-9AE41642874B");

        private static readonly Guid TableauCompatibilityGroupId = new Guid("93CDF94C-85B5-4353-99CD-83444F8C770E");
        private static readonly Guid TableauUniqueId = new Guid("5CE1A299-68D9-4139-9F79-AE3D337F91DC");


        /// <summary>
        /// The nested classes are public so callers can write
        /// WellKnownRegister.CompatibilityGroups.X; the attribute only silences the analyzer rule
        /// about that.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1034:NestedTypesShouldNotBeVisible", Justification = "Provides cleaner API.")]
        public static class CompatibilityGroups
        {
            /// <summary>
            /// An iterator, so each enumeration restarts and yields the same eleven static
            /// instances in this fixed order; it allocates no new detail objects.
            /// </summary>
            public static IEnumerable<CompatibilityGroupDetail> All
            {
                get
                {
                    yield return SqlServer;
                    yield return Ssas;
                    yield return Ssis;
                    yield return Ssrs;
                    yield return Oracle;
                    yield return FlatFile;
                    // Hive has no public property in this class, so enumerating All is the only
                    // way to reach this group instance.
                    yield return _hive;
                    yield return Informatica;
                    yield return DocxPress;
                    yield return OpenXml;
                    yield return Tableau;
                }
            }


            /// <summary>
            /// Each property returns a readonly static field, so repeated calls return the same
            /// reference; identity comparison between results of this property is therefore stable.
            /// </summary>
            public static CompatibilityGroupDetail DocxPress
            {
                get { return _docxPress; }
            }

            /// <summary>
            /// Built from the group id and a resource string. The same resource key is reused for
            /// the matching provider in Providers, so group and provider show the same text here.
            /// </summary>
            private static readonly CompatibilityGroupDetail _docxPress =
                new CompatibilityGroupDetail(DocxPressCompatibilityGroupId, StringResources.WellKnownProviderRegister_DOC_xPress_Metabase);

            public static CompatibilityGroupDetail FlatFile
            {
                get { return _flatFile; }
            }

            private static readonly CompatibilityGroupDetail _flatFile =
                new CompatibilityGroupDetail(FlatFileCompatibilityGroupId, StringResources.WellKnownProviderRegister_Custom_metadata_import);

            /// <summary>
            /// Uses the plain Hive resource string, while the Hive provider uses a separate
            /// beta-labelled string, so group and provider text can differ.
            /// </summary>
            private static readonly CompatibilityGroupDetail _hive =
                new CompatibilityGroupDetail(HiveCompatibilityGroupId, StringResources.WellKnownProviderRegister_Hive);

            public static CompatibilityGroupDetail Informatica
            {
                get { return _informatica; }
            }

            private static readonly CompatibilityGroupDetail _informatica =
                new CompatibilityGroupDetail(InformaticaCompatibilityGroupId, StringResources.WellKnownProviderRegister_Informatica);

            public static CompatibilityGroupDetail OpenXml
            {
                get { return _openXml; }
            }

            private static readonly CompatibilityGroupDetail _openXml =
                new CompatibilityGroupDetail(OpenXmlCompatibilityGroupId, StringResources.WellKnownProviderRegister_Excel_Spreadsheet);

            public static CompatibilityGroupDetail Oracle
            {
                get { return _oracle; }
            }

            private static readonly CompatibilityGroupDetail _oracle =
                new CompatibilityGroupDetail(OracleCompatibilityGroupId, StringResources.WellKnownProviderRegister_Oracle);

            public static CompatibilityGroupDetail SqlServer
            {
                get { return _sqlServer;}
            }

            /// <summary>
            /// Static field initializers run when the class is first touched, so this object exists
            /// before SqlServer or All can return it, even though the property is declared above
            /// the field.
            /// </summary>
            private static readonly CompatibilityGroupDetail _sqlServer =
                new CompatibilityGroupDetail(SqlCompatibilityGroupId, StringResources.WellKnownProviderRegister_SQL_Server);

            public static CompatibilityGroupDetail Ssas
            {
                get { return _ssas; }
            }
            private static readonly CompatibilityGroupDetail _ssas =
                new CompatibilityGroupDetail(SsasCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSAS);

            public static CompatibilityGroupDetail Ssis
            {
                get { return _ssis; }
            }

            private static readonly CompatibilityGroupDetail _ssis =
                new CompatibilityGroupDetail(SsisCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSIS);

            public static CompatibilityGroupDetail Ssrs
            {
                get { return _ssrs; }
            }

            private static readonly CompatibilityGroupDetail _ssrs =
                new CompatibilityGroupDetail(SsrsCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSRS);

            public static CompatibilityGroupDetail Tableau
            {
                get { return _tableau; }
            }

            /// <summary>
            /// Tableau is the last of the eleven groups yielded by All.
            /// </summary>
            private static readonly CompatibilityGroupDetail _tableau = 
                new CompatibilityGroupDetail(TableauCompatibilityGroupId, StringResources.WellKnownProviderRegister_Tableau_Server);        
        }

        /// <summary>
        /// Paths pairs a query-path string with a resource string and a compatibility-group id, so
        /// a group's paths can be found by filtering on that id.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1034:NestedTypesShouldNotBeVisible", Justification = "Provides cleaner API.")]
        public static class Paths
        {
            /// <summary>
            /// Returns the backing list itself as an IEnumerable rather than a copy, so enumeration
            /// reflects exactly the thirty-four entries below, in declaration order.
            /// </summary>
            public static IEnumerable<PathDetail> All
            {
                get
                {
                    return _all;
                }
            }

            /// <summary>
            /// Entries are grouped by source in order: fourteen for SQL Server, six for SSIS, six
            /// for SSRS and eight for SSAS. Some resource strings repeat across groups, for example
            /// Paths_All_projects for SSIS and SSRS and Paths_All_databases for SQL Server and
            /// SSAS. The group id, not the text, is what tells those entries apart.
            /// </summary>
            private static readonly List<PathDetail> _all = new List<PathDetail>()
            {
                new PathDetail("/JobServer/Jobs/[type()==\"Microsoft.SqlServer.Management.Smo.Agent.Job\"]",
                               StringResources.Paths_All_jobs,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/[type()==\"Microsoft.SqlServer.Management.Smo.Database\"]",
                               StringResources.Paths_All_databases,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/UserDefinedFunctions/[type()==\"Microsoft.SqlServer.Management.Smo.UserDefinedFunction\"]",
                               StringResources.Paths_All_functions,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/StoredProcedures/[type()==\"Microsoft.SqlServer.Management.Smo.StoredProcedure\"]",
                               StringResources.Paths_All_procedures,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/Tables/[type()==\"Microsoft.SqlServer.Management.Smo.Table\"]",
                               StringResources.Paths_All_tables,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/Views/[type()==\"Microsoft.SqlServer.Management.Smo.View\"]",
                               StringResources.Paths_All_views,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/Tables/[type()==\"Microsoft.SqlServer.Management.Smo.Table\"]/Columns/",
                               StringResources.Paths_All_table_columns,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/Views/[type()==\"Microsoft.SqlServer.Management.Smo.View\"]/Columns/",
                               StringResources.Paths_All_view_columns,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/Tables/[type()==\"Microsoft.SqlServer.Management.Smo.Table\"]/Triggers/",
                               StringResources.Paths_All_table_triggers,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/Views/[type()==\"Microsoft.SqlServer.Management.Smo.View\"]/Triggers/",
                               StringResources.Paths_All_view_triggers,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/Users/[type()==\"Microsoft.SqlServer.Management.Smo.User\"]",
                               StringResources.Paths_All_database_users,
                               SqlCompatibilityGroupId),

                new PathDetail("/Logins/[type()==\"Microsoft.SqlServer.Management.Smo.Login\"]",
                               StringResources.Paths_All_server_logins,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/UserDefinedDataTypes/[type()==\"Microsoft.SqlServer.Management.Smo.UserDefinedDataType\"]",
                               StringResources.Paths_All_user_defined_scalar_types,
                               SqlCompatibilityGroupId),

                new PathDetail("/Databases/*/UserDefinedTableTypes/[type()==\"Microsoft.SqlServer.Management.Smo.UserDefinedTableType\"]",
                               StringResources.Paths_All_user_defined_table_types,
                               SqlCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.SqlServer.Dts.Runtime.Project\" || type() == \"Carbon.Virtual.Ssis.Project\"]",
                               StringResources.Paths_All_projects,
                               SsisCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.SqlServer.Dts.Runtime.ConnectionManager\"]",
                               StringResources.Paths_All_connection_managers,
                               SsisCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.SqlServer.Dts.Runtime.Package\"]",
                               StringResources.Paths_All_packages,
                               SsisCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.SqlServer.Dts.Runtime.DtsEventHandler\"]",
                               StringResources.Paths_All_event_handlers,
                               SsisCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.SqlServer.Dts.Runtime.Executables\"]/",
                               StringResources.Paths_All_tasks,
                               SsisCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.SqlServer.Dts.Pipeline.Wrapper.MainPipe\"]/Components/",
                               StringResources.Paths_All_components,
                               SsisCompatibilityGroupId),


                new PathDetail("//[type() == \"Carbon.Virtual.Microsoft.ReportingServices.ReportProject\"]",
                               StringResources.Paths_All_projects,
                               SsrsCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.ReportingServices.RdlObjectModel.Report\"]",
                               StringResources.Paths_All_reports,
                               SsrsCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.ReportingServices.RdlObjectModel.DataSet\"]",
                               StringResources.Paths_All_report_data_sets,
                               SsrsCompatibilityGroupId),

                new PathDetail("//[type() == \"Microsoft.ReportingServices.RdlObjectModel.DataSource\"]",
                               StringResources.Paths_All_report_data_sources,
                               SsrsCompatibilityGroupId),

                new PathDetail("//[type() == \"Carbon.Virtual.Microsoft.ReportingServices.SharedDataSet\"]",
                               StringResources.Paths_All_shared_data_sets,
                               SsrsCompatibilityGroupId),

                new PathDetail("//[type() == \"Carbon.Virtual.Microsoft.ReportingServices.SharedDataSource\"]",
                               StringResources.Paths_All_shared_data_sources,
                               SsrsCompatibilityGroupId),


                new PathDetail("/Databases/[type()==\"Microsoft.AnalysisServices.Database\"]",
                               StringResources.Paths_All_databases,
                               SsasCompatibilityGroupId),

                new PathDetail("/Databases/*/Cubes/",
                               StringResources.Paths_All_cubes,
                               SsasCompatibilityGroupId),

                new PathDetail("/Databases/*/DataSourceViews/",
                               StringResources.Paths_All_data_source_views,
                               SsasCompatibilityGroupId),

                new PathDetail("/Databases/*/DataSources/",
                               StringResources.Paths_All_data_sources,
                               SsasCompatibilityGroupId),

                new PathDetail("/Databases/*/Dimensions/",
                               StringResources.Paths_All_dimensions,
                               SsasCompatibilityGroupId),

                new PathDetail("/Databases/*/Cubes/*/Dimensions/",
                               StringResources.Paths_All_cube_dimensions,
                               SsasCompatibilityGroupId),

                new PathDetail("/Databases/*/Cubes/*/Kpis/",
                               StringResources.Paths_All_kpis,
                               SsasCompatibilityGroupId),

                new PathDetail("/Databases/*/Cubes/*/MeasureGroups/",
                               StringResources.Paths_All_measure_groups,
                               SsasCompatibilityGroupId),

            };
            
            /// <summary>
            /// Filters by group id with deferred LINQ, so the list is scanned only when the result
            /// is enumerated. Passing null disables the filter and yields all thirty-four entries.
            /// For example, passing SsasCompatibilityGroupId yields the eight SSAS entries, in list
            /// order.
            /// </summary>
            public static IEnumerable<PathDetail> For(Guid? compatibilityGroupId)
            {
                // The HasValue test short-circuits first, so Value is read only when an id was
                // supplied. An unknown id simply matches nothing and yields an empty sequence
                // rather than throwing.
                return _all.Where(x => !compatibilityGroupId.HasValue || compatibilityGroupId.Value == x.CompatibilityGroupId);
            }

            /// <summary>
            /// Each group property delegates to For, so it returns a fresh lazy query on every
            /// access rather than a cached collection.
            /// </summary>
            public static IEnumerable<PathDetail> FlatFile
            {
                get
                {
                    // With the list as it stands, no entry carries the FlatFile group id, so this
                    // yields an empty sequence; the same holds for Hive, Informatica, OpenXml and
                    // Oracle below.
                    return For(FlatFileCompatibilityGroupId);
                }
            }

            public static IEnumerable<PathDetail> Hive
            {
                get
                {
                    return For(HiveCompatibilityGroupId);
                }
            }

            public static IEnumerable<PathDetail> Informatica
            {
                get
                {
                    return For(InformaticaCompatibilityGroupId);
                }
            }

            public static IEnumerable<PathDetail> OpenXml
            {
                get
                {
                    return For(OpenXmlCompatibilityGroupId);
                }
            }

            public static IEnumerable<PathDetail> Oracle
            {
                get
                {
                    return For(OracleCompatibilityGroupId);
                }
            }

            /// <summary>
            /// Yields the fourteen SQL Server entries, from the jobs path through the user-defined
            /// table types path.
            /// </summary>
            public static IEnumerable<PathDetail> SqlServer
            {
                get { return For(SqlCompatibilityGroupId); }
            }

            /// <summary>
            /// Yields the eight SSAS entries; their path strings, apart from the first, carry no
            /// type() filter and select by position under /Databases alone.
            /// </summary>
            public static IEnumerable<PathDetail> Ssas
            {
                get { return For(SsasCompatibilityGroupId); }
            }

            /// <summary>
            /// Yields the six SSIS entries, each of which begins with // and selects by type() name
            /// rather than by a fixed root.
            /// </summary>
            public static IEnumerable<PathDetail> Ssis
            {
                get { return For(SsisCompatibilityGroupId); }
            }

            /// <summary>
            /// Yields the six SSRS entries; the first shares its resource string with the first
            /// SSIS entry, but the group id keeps them apart here.
            /// </summary>
            public static IEnumerable<PathDetail> Ssrs
            {
                get { return For(SsrsCompatibilityGroupId); }
            }
        }



        /// <summary>
        /// The second suppression covers the type name Providers also being used as a namespace
        /// name, which the analyzer would otherwise flag.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1034:NestedTypesShouldNotBeVisible", Justification = "Provides cleaner API.")]
        [SuppressMessage("Microsoft.Naming", "CA1724:TypeNamesShouldNotMatchNamespaces", Justification = "Acceptable here.")]
        public static class Providers
        {
            /// <summary>
            /// An iterator yielding eighteen providers in a fixed order, grouped by source. For
            /// walks this same sequence, so this order decides which provider comes back first when
            /// ids are compared.
            /// </summary>
            public static IEnumerable<ProviderDetail> All
            {
                get
                {
                    // Versioned providers follow their unversioned or base entry, keeping each
                    // source's providers next to each other.
                    yield return SqlServer;

                    // Three SSAS providers in a row, all carrying SsasCompatibilityGroupId.
                    yield return Ssas;
                    yield return Ssas2016;
                    yield return Ssas2017;

                    // Six SSIS providers in a row, all carrying SsisCompatibilityGroupId; Ssis2012
                    // is the seventh item yielded overall.
                    yield return Ssis2005;
                    yield return Ssis2008;
                    yield return Ssis2012;
                    yield return Ssis2014;
                    yield return Ssis2016;
                    yield return Ssis2017;

                    yield return Ssrs;

                    yield return Oracle;

                    yield return FlatFile;

                    yield return Hive;

                    yield return Informatica;

                    yield return DocxPress;

                    yield return OpenXml;

                    yield return Tableau;
                }
            }


            /// <summary>
            /// As in CompatibilityGroups, each property hands back one readonly static instance, so
            /// the object returned here is the same one All yields.
            /// </summary>
            public static ProviderDetail DocxPress
            {
                get { return _docxPress; }
            }

            /// <summary>
            /// Built from the unique id, then the group id, then a resource string; the unique id
            /// is what For matches on.
            /// </summary>
            private static readonly ProviderDetail _docxPress =
                new ProviderDetail(DocxPressUniqueId, DocxPressCompatibilityGroupId, StringResources.WellKnownProviderRegister_DOC_xPress_Metabase);

            public static ProviderDetail FlatFile
            {
                get { return _flatFile; }
            }

            private static readonly ProviderDetail _flatFile =
                new ProviderDetail(FlatFileUniqueId, FlatFileCompatibilityGroupId, StringResources.WellKnownProviderRegister_Custom_metadata_import);

            public static ProviderDetail Hive
            {
                get { return _hive; }
            }

            /// <summary>
            /// The provider text comes from a beta-labelled resource, unlike the Hive group's text;
            /// the same holds for Informatica and Oracle below.
            /// </summary>
            private static readonly ProviderDetail _hive =
                new ProviderDetail(HiveUniqueId, HiveCompatibilityGroupId, StringResources.Providers_Hive__Beta_);

            public static ProviderDetail Informatica
            {
                get { return _informatica; }
            }

            /// <summary>
            /// Shares InformaticaCompatibilityGroupId with the Informatica group, which is how a
            /// provider finds its group in CompatibilityGroups.
            /// </summary>
            private static readonly ProviderDetail _informatica =
                new ProviderDetail(InformaticaUniqueId, InformaticaCompatibilityGroupId, StringResources.Providers_Informatica_PowerCenter__Beta_);

            public static ProviderDetail OpenXml
            {
                get { return _openXml; }
            }

            private static readonly ProviderDetail _openXml =
                new ProviderDetail(OpenXmlUniqueId, OpenXmlCompatibilityGroupId, StringResources.WellKnownProviderRegister_Excel_Spreadsheet);

            public static ProviderDetail Oracle
            {
                get { return _oracle; }
            }

            /// <summary>
            /// The beta-labelled resource string is the only difference from the Oracle group's own
            /// text; the ids link the two.
            /// </summary>
            private static readonly ProviderDetail _oracle =
                new ProviderDetail(OracleUniqueId, OracleCompatibilityGroupId, StringResources.Providers_Oracle__Beta_);

            public static ProviderDetail SqlServer
            {
                get { return _sqlServer; }
            }

            private static readonly ProviderDetail _sqlServer =
                new ProviderDetail(SqlServerUniqueId, SqlCompatibilityGroupId, StringResources.WellKnownProviderRegister_SQL_Server);

            public static ProviderDetail Ssas
            {
                get { return _ssas; }
            }

            /// <summary>
            /// The base SSAS provider uses a resource distinct from the group's SSAS text, while
            /// Ssas2016 and Ssas2017 below use their own strings.
            /// </summary>
            private static readonly ProviderDetail _ssas =
                new ProviderDetail(SsasUniqueId, SsasCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSAS_2005_2014);

            public static ProviderDetail Ssas2016
            {
                get { return _ssas2016; }
            }

            /// <summary>
            /// Shares the group id with the other SSAS providers and differs only in unique id and
            /// text, so path lookups by group treat all three the same.
            /// </summary>
            private static readonly ProviderDetail _ssas2016 = 
                new ProviderDetail(Ssas2016UniqueId, SsasCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSAS_2016);

            public static ProviderDetail Ssas2017
            {
                get { return _ssas2017; }
            }

            private static readonly ProviderDetail _ssas2017 =
                new ProviderDetail(Ssas2017UniqueId, SsasCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSAS_2017);


            public static ProviderDetail Ssis2005
            {
                get { return _ssis2005; }
            }

            private static readonly ProviderDetail _ssis2005 =
                new ProviderDetail(Ssis2005UniqueId, SsisCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSIS_2005);

            public static ProviderDetail Ssis2008
            {
                get { return _ssis2008; }
            }

            private static readonly ProviderDetail _ssis2008 =
                new ProviderDetail(Ssis2008UniqueId, SsisCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSIS_2008);

            public static ProviderDetail Ssis2012
            {
                get { return _ssis2012; }
            }

            private static readonly ProviderDetail _ssis2012 =
                new ProviderDetail(Ssis2012UniqueId, SsisCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSIS_2012);

            public static ProviderDetail Ssis2014
            {
                get { return _ssis2014; }
            }

            private static readonly ProviderDetail _ssis2014 =
                new ProviderDetail(Ssis2014UniqueId, SsisCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSIS_2014);

            public static ProviderDetail Ssis2016
            {
                get { return _ssis2016; }
            }

            private static readonly ProviderDetail _ssis2016 =
                new ProviderDetail(Ssis2016UniqueId, SsisCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSIS_2016);

            public static ProviderDetail Ssis2017
            {
                get { return _ssis2017; }
            }

            private static readonly ProviderDetail _ssis2017 =
                new ProviderDetail(Ssis2017UniqueId, SsisCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSIS_2017);

            public static ProviderDetail Ssrs
            {
                get { return _ssrs; }
            }

            /// <summary>
            /// The single SSRS provider; its resource string differs from the SSRS group's text.
            /// </summary>
            private static readonly ProviderDetail _ssrs =
                new ProviderDetail(SsrsUniqueId, SsrsCompatibilityGroupId, StringResources.WellKnownProviderRegister_SSRS_2008_R2__2012);

            public static ProviderDetail Tableau
            {
                get { return _tableau; }
            }

            /// <summary>
            /// Tableau is the eighteenth and last provider yielded by All.
            /// </summary>
            private static readonly ProviderDetail _tableau = 
                new ProviderDetail(TableauUniqueId, TableauCompatibilityGroupId, StringResources.WellKnownProviderRegister_Tableau_Server);        


            /// <summary>
            /// Linear lookup by unique id over All, which restarts the iterator on each call. It
            /// returns the first match, or null when no provider carries the id. For example,
            /// passing Ssis2012UniqueId stops at the seventh item yielded and returns the Ssis2012
            /// instance.
            /// </summary>
            public static ProviderDetail For(Guid providerUniqueId)
            {
                // Matches only on UniqueId, never on the group id, so passing a
                // compatibility-group id here finds no provider and returns null.
                return All.FirstOrDefault(x => x.UniqueId == providerUniqueId);
            }
        }


       
    }
}
