/*
 * Builds validation tests for an Analysis Services database chosen in a wizard, adding new test
 * groups straight to the suite. CreateEditor must run before ModifyTestSuite, because it stores
 * the control whose view model supplies the selected tree items and the generation options. For a
 * tabular 1200 database each selected table gets a group with a row-count test and per-column
 * tests. Otherwise each selected cube gets a group of measure tests, and each data-source-backed
 * dimension gets its own group of attribute tests. Count and measure tests compare an SSAS scalar
 * with a scalar from the source data connection, while member tests compare an SSAS scalar with
 * the static value 1. Connection assets live on the owning suite and are reused when a matching
 * connection string already exists.
 */
#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Ssas;
using GarbeNix.LegiTest.Ssas.Helpers;
using GarbeNix.LegiTest.Ssas.ViewModels;
using GarbeNix.LegiTest.Ssas.Properties;
using GarbeNix.LegiTest.Core.Categories;
using System.Globalization;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Ssas.Enums;
using System.Diagnostics.CodeAnalysis;

namespace App.Ssas.TestSuiteWizard
{
    /// <summary>
    /// Holds per-session state in _wizardControl, so each editor session works through its own
    /// instance created by CreateWizard.
    /// </summary>
    internal class SsasTestSuiteWizard :
        ITestSuiteModifierWizard
    {
        /// <summary>
        /// Set by CreateEditor and read by ModifyTestSuite; while it is still null, ModifyTestSuite
        /// throws InvalidOperationException.
        /// </summary>
        private SsasTestSuiteWizardControl _wizardControl;

        /// <summary>
        /// Path geometry string handed to the factory as its fourth argument, next to the title,
        /// the category and the creation callback.
        /// </summary>
        private const string GeometryStreamTestSuiteWizard = "F1M108.173,87.188L59.674,114.96 59.674,60.336 108.173,32.716z M5.589,32.73L54.087,60.334 54.087,114.958 5.589,87.188z M56.881,0.001L0,29.532 0,90.428 56.881,123 113.762,90.428 113.762,29.532z";

        /// <summary>
        /// Registers the wizard with a localized title, the SSAS test category, the CreateWizard
        /// callback and the geometry string.
        /// </summary>
        public static ITestSuiteWizardFactory CreateFactory()
        {
            return new TestSuiteWizardFactory(Strings.SsasTestSuiteWizard_CreateFactory_Validation_testing,
                SsasTestCategory.Instance, CreateWizard, GeometryStreamTestSuiteWizard);
        }

        /// <summary>
        /// Factory callback; each call returns a new wizard that has no editor control until
        /// CreateEditor runs.
        /// </summary>
        private static ITestSuiteWizard CreateWizard()
        {
            return new SsasTestSuiteWizard();
        }

        /// <summary>
        /// Create an editor for it
        /// </summary>
        public WizardEditor CreateEditor(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
        {
            // Keeps the control so that ModifyTestSuite can later read the user's selections from
            // its view model; the same control is returned as the editor.
            _wizardControl = new SsasTestSuiteWizardControl(targetSuite, targetGroup, targetTest);
            return _wizardControl;
        }

        /// <summary>
        /// Adds groups directly to targetSuite and never uses targetGroup, which agrees with
        /// RequiresTargetGroup returning false.
        /// </summary>
        public void ModifyTestSuite(ITestSuite targetSuite, ITestGroup targetGroup)
        {
            if (_wizardControl == null)
                throw new InvalidOperationException();

            // The view model must be the SSAS wizard view model; a null or any other type throws
            // the same exception as a missing control.
            var viewModel = _wizardControl.ViewModel as SsasTestSuiteWizardControlViewModel;
            if (viewModel == null)
                throw new InvalidOperationException();

            if (viewModel.IsDatabaseTabular1200)
            {
                // Flattens every root item's tree through Children and keeps only checked nodes of
                // type Table; checked cubes are not looked at in this branch.
                var selectedTables = viewModel.RootItems.SelectMany(x => x.Flatten(y => y.Children)).Where(x => x.IsSelected && x.ItemType == SsasItemType.Table);
                foreach (var selectedTable in selectedTables)
                {
                    // Tables are matched by name; a selected name that no longer resolves in the
                    // model is skipped without creating a group.
                    var table = viewModel.Root.GetObjectByPath("./Tables/[@Name==\"" + selectedTable.Name + "\"]");
                    if (table != null)
                    {
                        // The group, named from the cleaned table name plus "Table Tests", is
                        // added to the suite before any tests are generated into it.
                        HandleTable(CreateGroup(targetSuite, table, "Table"), viewModel, table);
                    }
                }
            }
            else
            {
                // Empties the static dimension set for this run; without this, a dimension handled
                // in an earlier run would be skipped by the Add check in HandleCube.
                _cubeReferences.Clear();
                //find all selected items
                var selectedCubes = viewModel.RootItems.SelectMany(x => x.Flatten(y => y.Children)).Where(x => x.IsSelected && x.ItemType == SsasItemType.Cube);
                foreach (var selectedCube in selectedCubes)
                {
                    //find the object for the cube
                    var cube = viewModel.Root.GetObjectByPath("./Cubes/[@ID==\"" + selectedCube.Id + "\"]");
                    if (cube == null)
                    {
                        // Falls back to matching by name when no cube has the selected item's ID.
                        cube = viewModel.Root.GetObjectByPath("./Cubes/[@Name==\"" + selectedCube.Name + "\"]");
                        if (cube == null)
                            continue; //can't find the object, might have been renamed
                    }

                    // The suite is passed along with the cube group because dimension groups are
                    // added to the suite as siblings of the cube group.
                    HandleCube(targetSuite, CreateGroup(targetSuite, cube, "Cube"), viewModel, cube);
                }
            }
        }

        /// <summary>
        /// Handles generating tests for each column
        /// </summary>
        private static void HandleColumn(ITestGroup targetGroup, SsasTestSuiteWizardControlViewModel viewModel,
            ICarbonObject table, ConnectionAsset databaseConnection, ConnectionAsset dataSourceConnection)
        {
            // The source table name comes from the _TM_ExtProp_DbTableName annotation; when it is
            // missing or empty, every column keeps the default count query.
            var tableName = table.GetObjectByPath("./Annotations/_TM_ExtProp_DbTableName")?.Properties.Get("Value", string.Empty);

            //prepare columns
            IEnumerable<ICarbonObject> columns = ObjectPathResolver.FindObjectsByPath(table, "./Columns/[@Type != \"RowNumber\"]");
            if (viewModel.LimitAttributeGeneration)
            {
                // Take keeps the first N columns in the order the resolver returns them; a maximum
                // of 0 produces no column tests.
                columns = columns.Take(viewModel.MaximumAttributesToGenerate);
            }

            foreach (var column in columns)
            {

                var sqlQuery = ResourceStrings.DefaultSourceTableCount;
                if (!string.IsNullOrEmpty(tableName))
                {
                    // A query definition takes precedence over schema and table names: for
                    // example, a query "select * from t" becomes "(select * from t) viewSource",
                    // which is used as a derived table.
                    var queryDefinition = table.GetObjectByPath("./Annotations/_TM_ExtProp_QueryDefinition")?.Properties.Get("Value", string.Empty).Trim();
                    string sourceTable;
                    if (!string.IsNullOrEmpty(queryDefinition))
                    {
                        sourceTable = string.Format(CultureInfo.InvariantCulture, "({0}) viewSource", queryDefinition);
                    }
                    else
                    {
                        var schemaName = table.GetObjectByPath("./Annotations/_TM_ExtProp_DbSchemaName")?.Properties.Get("Value", string.Empty);

                        // Without a schema name the column is skipped entirely, so neither its
                        // count test nor its member test is generated.
                        if (string.IsNullOrEmpty(schemaName))
                            continue;

                        // For example, schema dbo and table Sales give [dbo].[Sales].
                        sourceTable = string.Format(CultureInfo.InvariantCulture, "[{0}].[{1}]", schemaName, tableName);
                    }

                    // An empty SourceColumn selects the whole-table count format, and a non-empty
                    // one selects the per-column count format.
                    var columnName = column.Properties.Get("SourceColumn", string.Empty);

                    sqlQuery = string.IsNullOrEmpty(columnName)
                        ? string.Format(CultureInfo.InvariantCulture, ResourceStrings.SourceTableCount, sourceTable)
                        : string.Format(CultureInfo.InvariantCulture, ResourceStrings.SourceTableColumnCount, sourceTable, columnName);

                }

                //Member existance
                if (viewModel.GenerateColumnCountTests)
                {
                    // true selects the column wording for the description, and "Model" takes the
                    // place of a cube name in the test name format.
                    GenerateCountTests(targetGroup, table, column, databaseConnection, dataSourceConnection, sqlQuery, true, "Model");
                }

                //member tests
                if (viewModel.GenerateColumnMemberTests)
                {
                    // Member tests need only the SSAS connection, so the data source connection is
                    // not passed.
                    GenerateMemberTests(targetGroup, table, column, databaseConnection, true, "Model");
                }
            }
        }
        /// <summary>
        /// Handles generating tests for each attribute
        /// </summary>
        private static void HandleDimension(ITestGroup targetGroup, SsasTestSuiteWizardControlViewModel viewModel, ICarbonObject dimension, string cubeName)
        {
            ConnectionAsset databaseConnection, dataSourceConnection;
            // Dimensions resolve their data source from their own DataSource reference
            // (non-tabular path), and the assets are placed on the owning suite.
            CreateConnections(targetGroup.OwningSuite, dimension, viewModel, false, out databaseConnection, out dataSourceConnection);

            //get the datasourceview
            var dataSourceView = GetChildByReference(dimension, "DataSourceView");

            //prepare attributes
            IEnumerable<ICarbonObject> attributes =
                ObjectPathResolver.FindObjectsByPath(dimension, "./Attributes/[@AttributeHierarchyVisible==\"True\"]");

            // The visibility filter is applied first and the limit afterwards, so hidden
            // attributes do not use up the maximum.
            if (viewModel.LimitAttributeGeneration)
            {
                attributes = attributes.Take(viewModel.MaximumAttributesToGenerate);
            }

            foreach (var attribute in attributes)
            {
                var ssasQuery = ResourceStrings.DefaultSourceTableCount;
                if (dataSourceView != null)
                {
                    // The table comes from the first key column's binding only, while column names
                    // are gathered from every key column; names that cannot be resolved are
                    // dropped.
                    var sourceTable = GetSourceTableName(attribute.GetObjectByPath("./KeyColumns/*/Source"), dataSourceView);
                    var columnNames = ObjectPathResolver.FindObjectsByPath(attribute, "./KeyColumns/*/Source").Select(x => GetColumnName(x, dataSourceView)).Where(x => !string.IsNullOrWhiteSpace(x)).ToList();
                    // With no resolvable key columns the query counts the whole source table; if
                    // the table could not be resolved either, the table argument is an empty
                    // string.
                    if (columnNames.Count < 1)
                    {
                        //handle count tests here
                        ssasQuery = string.Format(CultureInfo.InvariantCulture, ResourceStrings.SourceTableCount, sourceTable);
                    }
                    else
                    {
                        // Brackets and comma-joins the key columns, for example Id and Code give
                        // "[Id], [Code]"; Aggregate without a seed needs a non-empty list, which
                        // this branch guarantees.
                        var columns = columnNames.Select(x => "[" + x + "]").Aggregate((x, y) => x + ", " + y);

                        ssasQuery = string.Format(CultureInfo.InvariantCulture, ResourceStrings.SourceTableColumnCount, sourceTable, columns);
                    }

                }

                //Member existance
                if (viewModel.GenerateAttributeCountTests)
                {
                    //generate the tests
                    GenerateCountTests(targetGroup, dimension, attribute, databaseConnection, dataSourceConnection, ssasQuery, false, cubeName);
                }

                //member tests
                if (viewModel.GenerateAttributeMemberTests)
                {
                    // The cube name fills the last placeholder of the member-exists test name.
                    GenerateMemberTests(targetGroup, dimension, attribute, databaseConnection, false, cubeName);
                }
            }
        }

        /// <summary>
        /// Passes the DimensionMemberCount text, formatted with the parent, child and cube names,
        /// as the SSAS query argument, and passes the cleaned description as the test name;
        /// sourceQuery is the SQL side and the values are compared as int. The seven-argument
        /// overload is called, so the SSAS query asset is labelled MDX even when isTabular1200 is
        /// true.
        /// </summary>
        internal static void GenerateCountTests(ITestGroup targetGroup, ICarbonObject parent, ICarbonObject child, ConnectionAsset databaseConnection, ConnectionAsset dataSourceConnection, string sourceQuery, bool isTabular1200, string cubeName)
        {
            //names of the tests
            var testName = string.Format(CultureInfo.InvariantCulture, ResourceStrings.DimensionMemberCount, parent.ObjectName, child.ObjectName, cubeName);
            // Here isTabular1200 only chooses between the column wording and the attribute wording
            // of the description.
            var baseName = isTabular1200 ? Strings.SsasTestSuiteWizard_HandleColumn__0__Count : Strings.SsasTestSuiteWizard_HandleDimension__0__Count;
            var description = string.Format(CultureInfo.InvariantCulture, baseName, NameCleaner.GetCleanNameWithSpaces(child.ObjectName));

            //create test
            CreateScalarComparisonTest(testName, sourceQuery, databaseConnection.UniqueId, dataSourceConnection.UniqueId, typeof(int), targetGroup, description);
        }
        /// <summary>
        /// Passes the DimensionMemberExists text, formatted with the parent, child and cube names,
        /// as the SSAS query and expects the static value 1 as a short; the cleaned description
        /// becomes the test name.
        /// </summary>
        internal static void GenerateMemberTests(ITestGroup targetGroup, ICarbonObject parent, ICarbonObject child, ConnectionAsset databaseConnection, bool isTabular1200, string cubeName)
        {
            //names of the tests
            var testName = string.Format(CultureInfo.InvariantCulture, ResourceStrings.DimensionMemberExists, parent.ObjectName, child.ObjectName, cubeName);
            var baseName = isTabular1200 ? Strings.SsasTestSuiteWizard_HandleColumn__0__Member_Exists : Strings.SsasTestSuiteWizard_HandleDimension__0__Member_Exists;
            // The description is formatted with the current culture, while the query text uses the
            // invariant culture.
            var description = string.Format(CultureInfo.CurrentCulture,
                baseName, NameCleaner.GetCleanNameWithSpaces(child.ObjectName));

            //create actual member test
            CreateStaticComparisonTest(testName, databaseConnection.UniqueId, "1", typeof(short), targetGroup, description);

        }

        /// <summary>
        /// Turns a source binding into a SQL FROM fragment through the data source view. Returns an
        /// empty string when the binding, its TableID, the view or the matching table is missing,
        /// or when the schema or table name entries lack a Value.
        /// </summary>
        internal static string GetSourceTableName(ICarbonObject sourcePath, ICarbonObject dataSourceView)
        {
            if (sourcePath == null)
                return string.Empty;

            if (!sourcePath.Properties.HasProperty("TableID"))
                return string.Empty;

            if (dataSourceView == null)
                return string.Empty;

            //find table


            var table = dataSourceView.GetObjectByPath("./Schema/Tables/[@TableName==\"" + sourcePath.Properties.GetString("TableID") + "\"]");
            // The TableID of the binding is matched against the TableName of the tables in the
            // view's schema.
            if (table == null)
                return string.Empty;

            var queryDefinition = table.GetObjectByPath("./ExtendedProperties/QueryDefinition")?.Properties.Get("Value", string.Empty).Trim();
            // A named query in the view wins over the physical table and is wrapped as "(query)
            // viewSource".
            if (!string.IsNullOrEmpty(queryDefinition))
            {
                return string.Format(CultureInfo.InvariantCulture, "({0}) viewSource", queryDefinition);
            }

            var schema = table.GetObjectByPath("./ExtendedProperties/DbSchemaName");
            var tableName = table.GetObjectByPath("./ExtendedProperties/DbTableName");
            // Both extended properties must exist and both must carry a Value; otherwise the
            // method falls through to an empty string.
            if (schema != null && tableName != null)
            {
                if (schema.Properties.HasProperty("Value"))
                {
                    if (tableName.Properties.HasProperty("Value"))
                    {
                        return string.Format(CultureInfo.InvariantCulture, "[{0}].[{1}]", schema.Properties.GetString("Value"), tableName.Properties.GetString("Value"));
                    }
                }
            }

            return string.Empty;
        }
        /// <summary>
        /// Returns the DbColumnName extended property for the binding's TableID and ColumnID pair,
        /// or null when either ID is missing or the path finds nothing. The view is dereferenced
        /// without a check, and both callers call this only when the view is non-null.
        /// HandleDimension drops null names, and HandleCube replaces them with *.
        /// </summary>
        private static string GetColumnName(ICarbonObject sourcePath, ICarbonObject dataSourceView)
        {
            if (sourcePath != null)
            {
                if (sourcePath.Properties.HasProperty("TableID") && sourcePath.Properties.HasProperty("ColumnID"))
                {
                    //find table
                    var column =
                        dataSourceView.GetObjectByPath("./Schema/Tables/[@TableName==\"" +
                                                       sourcePath.Properties.GetString("TableID") + "\"]/Columns/[@ColumnName==\"" +
                                                       sourcePath.Properties.GetString("ColumnID") +
                                                       "\"]/ExtendedProperties/DbColumnName");

                    if (column != null)
                    {
                        if (column.Properties.HasProperty("Value"))
                        {
                            return column.Properties.GetString("Value");
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Builds a single-track test: one scalar query on the SSAS connection is stored under the
        /// resource key MDXValue, then checked for equality against comparableValue, using the
        /// comparison type derived from dataType.
        /// </summary>
        private static void CreateStaticComparisonTest(string mdxQuery, Guid ssasConnectionUniqueId, string comparableValue, Type dataType, ITestGroup targetGroup, string testName)
        {
            //create test object
            Test test = new Test { Name = testName };
            var mdxTrack = new TestExecutionTrack();


            //create our queries
            QueryAsset mdxQueryAsset = new QueryAsset
            {
                Query = mdxQuery,
                Name = Strings.SsasTestSuiteWizard_CreateStaticComparisonTest_MDX_Query
            };

            // The query asset must belong to the test because the action refers to it only by
            // UniqueId.
            test.Assets.Add(mdxQueryAsset);

            //create action
            mdxTrack.Steps.Add(new ExecuteQueryScalarAction
            {
                Name = Strings.SsasTestSuiteWizard_CreateStaticComparisonTest_Execute_MDX,
                TargetResourceKey = "MDXValue",
                ConnectionAssetUniqueId = ssasConnectionUniqueId,
                ExpectedType = dataType,
                QueryAssetUniqueId = mdxQueryAsset.UniqueId,
            });

            // The track is attached only after its step has been added.
            test.ExecutionTracks.Add(mdxTrack);

            //create assertion
            test.Assertions.Add(new ScalarComparisonAssertion
            {
                Name = Strings.SsasTestSuiteWizard_CreateStaticComparisonTest_Check_value,
                ResourceKey = "MDXValue",
                ComparisonValue = comparableValue,
                ComparableValueSource = ComparableValueSource.StaticValue,
                ComparisonType =
                    ScalarComparisonAssertion.GetComparisonType(dataType),
                EqualityType = ScalarEqualityType.Equal
            });

            // The finished test is added to the caller's group; nothing is returned.
            targetGroup.Tests.Add(test);
        }
        /// <summary>
        /// Shorthand for the non-tabular case, so the SSAS query asset is labelled MDX.
        /// </summary>
        private static void CreateScalarComparisonTest(string ssasQuery, string sqlQuery, Guid ssasConnectionUniqueId, Guid sqlConnectionUniqueId, Type dataType, ITestGroup targetGroup, string testName)
        {
            CreateScalarComparisonTest(ssasQuery, sqlQuery, ssasConnectionUniqueId, sqlConnectionUniqueId, dataType, targetGroup, testName, false);
        }

        /// <summary>
        /// Builds a two-track test: the SSAS query writes MDXValue and the SQL query writes
        /// SQLValue, and the assertion reads both keys. The key strings in the actions and in the
        /// assertion must stay in step.
        /// </summary>
        private static void CreateScalarComparisonTest(string ssasQuery, string sqlQuery, Guid ssasConnectionUniqueId, Guid sqlConnectionUniqueId, Type dataType, ITestGroup targetGroup, string testName, bool isTabular1200)
        {
            //create test object
            Test test = new Test { Name = testName };
            var ssasTrack = new TestExecutionTrack();
            var sqlTrack = new TestExecutionTrack();


            //create our queries
            QueryAsset ssasQueryAsset = new QueryAsset
            {
                Query = ssasQuery,
                Name = isTabular1200 ? Strings.SsasTestSuiteWizard_CreateStaticComparisonTest_DAX_Query : Strings.SsasTestSuiteWizard_CreateStaticComparisonTest_MDX_Query
            };

            // The SQL side is always labelled as a SQL query, whatever kind of database is on the
            // SSAS side.
            QueryAsset sqlQueryAsset = new QueryAsset
            {
                Query = sqlQuery,
                Name = Strings.SsasTestSuiteWizard_CreateScalarComparisonTest_SQL_Query
            };

            // Both query assets are added so that the two actions can refer to them by UniqueId.
            test.Assets.Add(ssasQueryAsset, sqlQueryAsset);

            //create actions
            ssasTrack.Steps.Add(new ExecuteQueryScalarAction
            {
                Name = Strings.SsasTestSuiteWizard_CreateStaticComparisonTest_Execute_MDX,
                TargetResourceKey = "MDXValue",
                ConnectionAssetUniqueId = ssasConnectionUniqueId,
                ExpectedType = dataType,
                QueryAssetUniqueId = ssasQueryAsset.UniqueId,
            });

            sqlTrack.Steps.Add(new ExecuteQueryScalarAction
            {
                Name = Strings.SsasTestSuiteWizard_CreateScalarComparisonTest_Execute_SQL,
                TargetResourceKey = "SQLValue",
                ConnectionAssetUniqueId = sqlConnectionUniqueId,
                ExpectedType = dataType,
                QueryAssetUniqueId = sqlQueryAsset.UniqueId,
            });

            // One track per connection: the SSAS track is added first and the SQL track second.
            test.ExecutionTracks.Add(ssasTrack);
            test.ExecutionTracks.Add(sqlTrack);

            //create assertion
            var comparisonAssertion = new ScalarComparisonAssertion
            {
                Name = Strings.SsasTestSuiteWizard_CreateScalarComparisonTest_Compare_values,
                ResourceKey = "MDXValue",
                ComparableResourceKey = "SQLValue",
                ComparableValueSource = ComparableValueSource.Resource,
                ComparisonType =
                    ScalarComparisonAssertion.GetComparisonType(dataType),
                EqualityType = ScalarEqualityType.Equal
            };

            // Only float and double get a tolerance; int, decimal and other types keep exact
            // equality. Table row counts are generated as double, so they also get this tolerance.
            if (dataType == typeof(float) || dataType == typeof(double))
            {
                //we need to have a bit of a tolerance for floats/doubles
                comparisonAssertion.EqualityType = ScalarEqualityType.WithinFixedTolerance;
                comparisonAssertion.Tolerance = 0.00001;
            }

            test.Assertions.Add(comparisonAssertion);

            targetGroup.Tests.Add(test);
        }

        /// <summary>
        /// Returns the source data connection, taken from the object's DataSource reference, and
        /// the SSAS connection, built from the view model's server and database names. An asset
        /// already in the container with the same non-null connection string is reused instead of
        /// creating another.
        /// </summary>
        private static void CreateConnections(ITestAssetContainer targetGroup, ICarbonObject carbonObject, SsasTestSuiteWizardControlViewModel viewModel, bool isTabular1200, out ConnectionAsset databaseConnection, out ConnectionAsset dataSourceConnection)
        {
            //create the sql connection
            var dataSourcePartition = carbonObject;
            if (isTabular1200)
            {
                // For tabular tables the DataSource reference is read from a partition's source
                // object rather than from the table itself.
                dataSourcePartition = carbonObject.GetObjectByPath("Partitions/*/Source");
            }
            var dataSource = GetChildByReference(dataSourcePartition, "DataSource");
            // Stays null when there is no data source or it has no ConnectionString; no existing
            // asset can then match, because the lookup requires a non-null string, so a new asset
            // with a null connection string is created.
            string dataSourceConnectionString = null;
            if (dataSource != null)
                dataSource.Properties.TryGetString("ConnectionString", out dataSourceConnectionString);

            // Matches by exact string equality, so connection strings that differ only in spacing
            // or case produce separate assets.
            var existingDataSource =
                targetGroup.Assets.OfType<ConnectionAsset>()
                    .FirstOrDefault(item => item.ConnectionString != null && (item.ConnectionString == dataSourceConnectionString));


            if (existingDataSource == null)
            {
                existingDataSource = new ConnectionAsset
                {
                    ProviderInvariantName = "System.Data.OleDb",
                    Name = Strings.SsasTestSuiteWizard_CreateConnections_Data_Source_Connection,
                    ConnectionString = dataSourceConnectionString
                };
            }

            dataSourceConnection = existingDataSource;
            //create the ssas connection
            var ssasConnectionString = string.Format(CultureInfo.InvariantCulture, "Provider=MSOLAP;Data Source={0};Integrated Security=SSPI;Initial Catalog={1}", viewModel.ServerName, viewModel.DatabaseName);

            // For example, server S and database D give "Provider=MSOLAP;Data Source=S;Integrated
            // Security=SSPI;Initial Catalog=D", matched against existing assets in the same way.
            var existingSSAS =
                targetGroup.Assets.OfType<ConnectionAsset>()
                    .FirstOrDefault(item => item.ConnectionString != null && (item.ConnectionString == ssasConnectionString));
            if (existingSSAS == null)
            {
                existingSSAS = new ConnectionAsset
                {
                    ProviderInvariantName = "System.Data.OleDb",
                    ConnectionString = ssasConnectionString,
                    Name = Strings.SsasTestSuiteWizard_CreateConnections_SSAS_Database_Connection,
                };
            }

            databaseConnection = existingSSAS;

            // Both assets are passed to Add after the lookup, including ones that were reused from
            // the container.
            targetGroup.Assets.Add(databaseConnection, dataSourceConnection);
        }

        /// <summary>
        /// Returns the target of the first reference with the given key, or null when the object is
        /// null or has no such reference; the null-conditionals let callers chain lookups, such as
        /// dimension then DataSource.
        /// </summary>
        private static ICarbonObject GetChildByReference(ICarbonObject carbonObject, string referenceKey)
        {
            var dataSource = carbonObject?.References.FirstOrDefault(x => x.ReferenceKey == referenceKey);

            return dataSource?.Reference;
        }

        /// <summary>
        /// Names the group as the cleaned object name, a space, the type, then " Tests"; for
        /// example, a cleaned name X with type Cube gives "X Cube Tests".
        /// </summary>
        private static TestGroup CreateGroup(ITestSuite targetSuite, ICarbonObjectNameTree dataSource, string type)
        {
            var parentName = NameCleaner.GetCleanNameWithSpaces(dataSource.ObjectName);
            var parentTestGroup = new TestGroup
            {
                Name = parentName + " " + type + " Tests"
            };

            // The group is added to the suite immediately, even if no tests end up being generated
            // into it.
            targetSuite.TestGroups.Add(parentTestGroup);
            return parentTestGroup;
        }

        /// <summary>
        /// Creates the connections first, then adds an optional row-count test, then column tests
        /// when either column option is enabled.
        /// </summary>
        private static void HandleTable(ITestGroup targetGroup, SsasTestSuiteWizardControlViewModel viewModel, ICarbonObject table)
        {
            ConnectionAsset databaseConnection, dataSourceConnection;
            CreateConnections(targetGroup.OwningSuite, table, viewModel, true, out databaseConnection, out dataSourceConnection);

            if (viewModel.GenerateTableRowCountTests)
            {
                GenerateTableCountTests(targetGroup, table, databaseConnection, dataSourceConnection);
            }

            // Skips the column walk when both column options are off, since it would generate
            // nothing.
            if (!viewModel.GenerateColumnCountTests && !viewModel.GenerateColumnMemberTests)
                return;

            HandleColumn(targetGroup, viewModel, table, databaseConnection, dataSourceConnection);
        }

        /// <summary>
        /// Compares the SSAS row count of the model table with a SQL count over the bare source
        /// table name, without schema or query definition, as double with tolerance. Tables without
        /// a DbTableName annotation get no row-count test.
        /// </summary>
        internal static void GenerateTableCountTests(ITestGroup targetGroup, ICarbonObject table, ConnectionAsset databaseConnection, ConnectionAsset dataSourceConnection)
        {
            //let's do our initial checks
            var tableName = table.GetObjectByPath("./Annotations/_TM_ExtProp_DbTableName")?.Properties.Get("Value", string.Empty);
            if (string.IsNullOrEmpty(tableName))
                return;

            var sqlQuery = string.Format(CultureInfo.InvariantCulture, ResourceStrings.SourceTableCount, tableName);
            var ssasQuery = string.Format(CultureInfo.InvariantCulture, ResourceStrings.MeasureTargetQueryTabular1200, table.ObjectName);
            var testName = string.Format(CultureInfo.CurrentCulture, Strings.SsasTestSuiteWizard_HandleTable__0__Count, NameCleaner.GetCleanNameWithSpaces(table.ObjectName));
            //generate the tests
            CreateScalarComparisonTest(ssasQuery, sqlQuery, databaseConnection.UniqueId, dataSourceConnection.UniqueId, typeof(double), targetGroup, testName, isTabular1200: true);
        }

        /// <summary>
        /// Measure tests go into the cube group, and attribute tests go into separate dimension
        /// groups that are added to the suite.
        /// </summary>
        private static void HandleCube(ITestSuite targetSuite, ITestGroup targetGroup, SsasTestSuiteWizardControlViewModel viewModel, ICarbonObject cube)
        {
            if (viewModel.GenerateMeasureTests)
            {
                // Calls the three-argument overload, which holds the measure logic.
                HandleCube(targetGroup, viewModel, cube);
            }

            // When both attribute options are off, dimensions are not visited and no dimension
            // groups are created.
            if (!viewModel.GenerateAttributeCountTests && !viewModel.GenerateAttributeMemberTests)
                return;

            //handle dimensions, handle attribute counting
            foreach (var dimensionRef in ObjectPathResolver.FindObjectsByPath(cube, "./Dimensions/"))
            {
                //look up dimension
                var dim = GetChildByReference(dimensionRef, "Dimension");
                //only know how to handle cube dimensions right now (we don't handle regular dimensions at this time)
                if (GetChildByReference(dim, "DataSource") == null)
                    continue;

                // Add returns false for a dimension path already seen in this run, so a dimension
                // shared by several cubes gets one group, and its tests carry the name of the
                // first cube that referenced it.
                if (_cubeReferences.Add(dim.GetObjectPath()))
                    HandleDimension(CreateGroup(targetSuite, dim, "Dimension"), viewModel, dim, cube.ObjectName);
            }
        }

        /// <summary>
        /// For every measure in every measure group, builds a SQL aggregate over the measure's
        /// source column and an SSAS query over the measure, compared using the CLR type mapped
        /// from the measure's DataType.
        /// </summary>
        private static void HandleCube(ITestGroup targetGroup, SsasTestSuiteWizardControlViewModel viewModel, ICarbonObject cube)
        {
            ConnectionAsset databaseConnection, dataSourceConnection;
            CreateConnections(targetGroup.OwningSuite, cube, viewModel, false, out databaseConnection, out dataSourceConnection);

            //get data source view reference
            var dataSourceView = GetChildByReference(cube, "DataSourceView");
            //get measures
            var measures = ObjectPathResolver.FindObjectsByPath(cube, "./MeasureGroups/*/Measures/");

            // Measures are not limited by the attribute maximum; every measure found produces a
            // test.
            foreach (var measure in measures)
            {
                //query definition
                var ssasQuery = ResourceStrings.DefaultMeasureSource;

                //data type
                var dataType = measure.Properties.Get("DataType", string.Empty);

                // Measures without a DataType compare as double and therefore get the float
                // tolerance.
                var measureType = typeof (double);
                if (!string.IsNullOrEmpty(dataType))
                {
                    measureType = GetDataType(dataType);
                }
                // For example, DataType "Integer" maps to int and then to the SQL type name "int";
                // an unlisted DataType maps to string and then to "nvarchar(MAX)".
                var sqlType = GetSqlType(measureType);

                // Without a data source view the SQL side stays at the DefaultMeasureSource text.
                if (dataSourceView != null)
                {
                    var source = measure.GetObjectByPath("./Source/Source");
                    var tableName = GetSourceTableName(source, dataSourceView);
                    var columnName = GetColumnName(source, dataSourceView);
                    // AggregateFunction defaults to Sum; when no column resolves, * is passed in
                    // place of a bracketed column name.
                    var aggFunc = measure.Properties.Get("AggregateFunction", "Sum");
                    ssasQuery = string.Format(CultureInfo.InvariantCulture, ResourceStrings.MeasureSourceQuery, aggFunc, string.IsNullOrEmpty(columnName) ? "*" : "[" + columnName + "]", sqlType, tableName);
                }


                // Here ssasQuery holds the SQL source query and targetQuery the SSAS query; the
                // call below passes targetQuery first and ssasQuery second, matching the
                // SSAS-then-SQL parameter order.
                var targetQuery = string.Format(CultureInfo.InvariantCulture, ResourceStrings.MeasureTargetQuery, measure.ObjectName, cube.ObjectName);
                var testName = string.Format(CultureInfo.CurrentCulture, Strings.SsasTestSuiteWizard_HandleCube__0__Measure_Test, NameCleaner.GetCleanNameWithSpaces(measure.ObjectName));

                //generate the tests
                CreateScalarComparisonTest(targetQuery, ssasQuery, databaseConnection.UniqueId, dataSourceConnection.UniqueId, measureType, targetGroup, testName);
            }
        }

        /// <summary>
        /// Gets the matching sql type based on the passed-in type
        /// </summary>
        public static string GetSqlType(Type target)
        {
            string sqlType;
            // Unmapped types fall back to "float"; for example, typeof(char) is not in the table
            // and yields "float".
            if (!SqlTypes.TryGetValue(target, out sqlType))
            {
                return "float";
            }

            return sqlType;
        }

        /// <summary>
        /// Maps SSAS DataType names to CLR types. Unsigned names map to the signed type of the same
        /// width (UnsignedInt gives int), and any unlisted name gives string.
        /// SuppressMessageAttribute is conditional on the CODE_ANALYSIS symbol, which the #define
        /// at the top supplies.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Can't really simplify it further")]
        internal static Type GetDataType(string targetType)
        {
            switch (targetType)
            {
                case "BigInt":
                    return typeof(long);
                case "Boolean":
                    return typeof(bool);
                case "Currency":
                    return typeof(decimal);
                case "Date":
                    return typeof(DateTime);
                case "Double":
                    return typeof(double);
                case "Integer":
                    return typeof(int);
                case "Single":
                    return typeof(float);
                case "SmallInt":
                    return typeof(short);
                case "TinyInt":
                    return typeof(byte);
                case "UnsignedBigInt":
                    return typeof(long);
                case "UnsignedInt":
                    return typeof(int);
                case "UnsignedSmallInt":
                    return typeof(short);
                case "UnsignedTinyInt":
                    return typeof(byte);
                default:
                    return typeof(string);
            }
        }

        /// <summary>
        /// False because the wizard creates and adds its own groups to the suite.
        /// </summary>
        public bool RequiresTargetGroup => false;

        /// <summary>
        /// Object paths of dimensions that already have a group. The set is static, so it is shared
        /// by all wizard instances, and it is cleared only when the cube branch of ModifyTestSuite
        /// starts.
        /// </summary>
        private static readonly HashSet<String> _cubeReferences = new HashSet<string>();

        /// <summary>
        /// CLR type to SQL type names used in measure source queries; note that double maps to
        /// "float" and float maps to "real".
        /// </summary>
        private static readonly Dictionary<Type, string> SqlTypes = new Dictionary<Type, string>
        {
            { typeof (bool), "bit"},
            { typeof (DateTime), "datetime"},
            { typeof (decimal), "decimal(22,10)"},
            { typeof (float), "real"},
            { typeof (double), "float"},
            { typeof (Guid), "uniqueidentifier"},
            { typeof (byte), "tinyint"},
            { typeof (short), "smallint"},
            { typeof (int), "int"},
            { typeof (long), "bigint"},
            { typeof (string), "nvarchar(MAX)"}
        };
    }
}
