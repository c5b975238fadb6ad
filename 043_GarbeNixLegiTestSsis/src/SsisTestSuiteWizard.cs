/*
 * Turns each SSIS package selected in the wizard's view model into a generated test group on the
 * target suite. CreateEditor must run first: it builds the control whose view model
 * ModifyTestSuite later reads, and that control is the only state kept between calls. For each
 * package, ModifyTestSuite parses the stored byte tree with CarbonReader and adds a package asset
 * and a "Package Execution" test that loads and runs the package. Depending on the view model
 * options, it then adds output-variable checks for Execute SQL tasks and expected-versus-actual
 * grid comparisons for data flow destinations. CreateConnectionAssets maps the package's
 * connection managers to assets, and GetConnectionAssetForTask looks those assets up by connection
 * manager ID. Generated steps and assertions find each other's values through shared resource keys
 * such as "LoadedPackage".
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using GarbeNix.Common.FileHandling;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.CarbonFramework;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Ssis.Properties;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Wizard that edits a test suite from SSIS packages; the three collaborators are injected, and
    /// the editor control is created lazily by CreateEditor.
    /// </summary>
    public class SsisTestSuiteWizard : ITestSuiteModifierWizard
    {
        /// <summary>
        /// Passed through to the editor control, which uses it to offer package sources.
        /// </summary>
        private readonly ISsisSourceProvider m_sourceProvider;

        /// <summary>
        /// Passed through to the editor control alongside the source provider.
        /// </summary>
        private readonly ISsisActionProvider m_actionProvider;

        /// <summary>
        /// Called once per package in ModifyTestSuite, so each generated group gets its own package
        /// reference asset.
        /// </summary>
        private readonly Func<PackageReferenceAsset> m_assetFactory;

        /// <summary>
        /// Set by CreateEditor and replaced on every call; ModifyTestSuite throws while it is still
        /// null.
        /// </summary>
        private SsisTestSuiteWizardControl m_control;

        /// <summary>
        /// Rejects a null argument with ArgumentNullException naming the parameter, so the fields
        /// are never null afterwards.
        /// </summary>
        public SsisTestSuiteWizard(ISsisSourceProvider sourceProvider, ISsisActionProvider actionProvider,
                                   Func<PackageReferenceAsset> assetFactory)
        {
            if (sourceProvider == null)
            {
                throw new ArgumentNullException("sourceProvider");
            }

            if (actionProvider == null)
            {
                throw new ArgumentNullException("actionProvider");
            }

            if (assetFactory == null)
            {
                throw new ArgumentNullException("assetFactory");
            }

            m_sourceProvider = sourceProvider;
            m_actionProvider = actionProvider;
            m_assetFactory = assetFactory;
        }

        /// <summary>
        /// Resolves the asset for the connection used by a task or component, by reading
        /// ConnectionManagerID from its RuntimeConnections child and looking that value up in the
        /// dictionary from CreateConnectionAssets. It returns null when the child is missing, the
        /// property is absent, or no asset has that ID, so callers must handle null.
        /// </summary>
        private static ITestAsset GetConnectionAssetForTask(ICarbonObject task,
                                                            IDictionary<string, ITestAsset> connectionAssets)
        {
            ICarbonObject runtimeConnections = task.GetObjectByPath("./RuntimeConnections/");
            if (runtimeConnections == null || !runtimeConnections.Properties.HasProperty("ConnectionManagerID"))
            {
                return null;
            }

            string cmId = runtimeConnections.Properties.GetString("ConnectionManagerID");
            ITestAsset asset;
            if (!connectionAssets.TryGetValue(cmId, out asset))
            {
                return null;
            }

            return asset;
        }

        /// <summary>
        /// Suppressed because the binding needs an instance property even though the value is
        /// constant.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Needed for binding")]
        public bool RequiresTargetGroup
        {
            get { return false; }
        }

        /// <summary>
        /// Builds one asset per connection manager that has an "ID" property, keyed by that ID;
        /// connections without an ID are skipped. The asset starts as a ConnectionAsset carrying
        /// the connection string and, where it can be derived, a provider invariant name. Flat-file
        /// connections are replaced by a file reference asset when their format is recognized.
        /// Because the last write wins, a duplicate ID keeps only the later connection.
        /// </summary>
        internal static IDictionary<string, ITestAsset> CreateConnectionAssets(ICarbonObject package)
        {
            var assets = new Dictionary<string, ITestAsset>();

            IEnumerable<ICarbonObject> connections = ObjectPathResolver.FindObjectsByPath(package, "/Connections/");
            foreach (ICarbonObject connection in connections)
            {
                if (connection.Properties.HasProperty("ID"))
                {
                    string id = connection.Properties.GetString("ID");

                    var connectionAsset = new ConnectionAsset();
                    ITestAsset asset = connectionAsset;

                    if (connection.Properties.HasProperty("ConnectionString"))
                    {
                        connectionAsset.ConnectionString = connection.Properties.GetString("ConnectionString");
                    }

                    if (connection.Properties.HasProperty("CreationName"))
                    {
                        string creationName = connection.Properties.GetString("CreationName");
                        // An OLEDB creation name is compared case-insensitively, so "oledb" also
                        // maps to the OleDb provider.
                        if (string.Equals(creationName, "OLEDB", StringComparison.OrdinalIgnoreCase))
                        {
                            connectionAsset.ProviderInvariantName = "System.Data.OleDb";
                        }
                        else if (creationName.StartsWith("ADO.NET:", StringComparison.OrdinalIgnoreCase))
                        {
                            // Takes the first registered provider whose invariant name occurs
                            // inside the creation name after the prefix. For example,
                            // "ADO.NET:System.Data.SqlClient..." contains "System.Data.SqlClient"
                            // at index 8, which is greater than 0. If nothing matches, the
                            // provider name stays unset.
                            ProviderEntry providerEntry = ProviderEntryHelper.GetProviderEntries().FirstOrDefault(x => creationName.IndexOf(x.InvariantName, StringComparison.OrdinalIgnoreCase) > 0);
                            if (providerEntry != null)
                            {
                                connectionAsset.ProviderInvariantName = providerEntry.InvariantName;
                            }
                        }
                        else if (string.Equals(creationName, "FLATFILE", StringComparison.OrdinalIgnoreCase))
                        {
                            // A flat-file connection without a Format is dropped entirely:
                            // continue skips the naming and the dictionary insert.
                            if (!connection.Properties.HasProperty("Format"))
                            {
                                continue;
                            }

                            var format = connection.Properties.GetString("Format");
                            // RaggedRight and FixedWidth share one asset type and differ only in
                            // FileType.
                            bool isRagged = string.Equals(format, "RaggedRight", StringComparison.OrdinalIgnoreCase);
                            bool isFixed = string.Equals(format, "FixedWidth", StringComparison.OrdinalIgnoreCase);
                            if (isRagged || isFixed)
                            {
                                var fixedWidthFileReferenceAsset = new FixedWidthFileReferenceAsset
                                {
                                    FileInformation = new FixedWidthFileSourceInformation
                                    {
                                        FileType = isRagged ? FlatFileType.RaggedRight : FlatFileType.FixedWidth
                                    }
                                };


                                if (connection.Properties.HasProperty("ConnectionString"))
                                {
                                    // The chained assignment stores the connection string, which
                                    // for a flat file is the file path, both on the asset and on
                                    // its file information.
                                    fixedWidthFileReferenceAsset.FileName =
                                        fixedWidthFileReferenceAsset.FileInformation.FileName =
                                        connection.Properties.GetString("ConnectionString");
                                }

                                asset = fixedWidthFileReferenceAsset;
                            }
                            else if (string.Equals(format, "Delimited", StringComparison.OrdinalIgnoreCase))
                            {
                                var delimitedFileReferenceAsset = new DelimitedFileReferenceAsset();
                                // For delimited files, the file information object is created only
                                // when a connection string exists; otherwise it is left unset
                                // here.
                                if (connection.Properties.HasProperty("ConnectionString"))
                                {
                                    delimitedFileReferenceAsset.FileInformation = new DelimitedFileSourceInformation();
                                    delimitedFileReferenceAsset.FileName =
                                        delimitedFileReferenceAsset.FileInformation.FileName =
                                        connection.Properties.GetString("ConnectionString");
                                }

                                // Any other flat-file format falls through and keeps the plain
                                // ConnectionAsset built above.
                                asset = delimitedFileReferenceAsset;
                            }
                        }
                    }

                    // Falls back to the object's own name when the connection has no Name
                    // property, so every stored asset has a name.
                    asset.Name = connection.Properties.HasProperty("Name")
                                     ? connection.Properties.GetString("Name")
                                     : connection.ObjectName;

                    assets[id] = asset;
                }
            }

            return assets;
        }

        /// <summary>
        /// Appends an action to the test's first execution track, which must already exist. Both
        /// callers add one before calling. When time validation is on, the action is wrapped
        /// between a start and an end timing step, so the measured span covers only that action.
        /// The end step writes the elapsed time to a resource key built from itemName, for example
        /// "ExecutePackage_TimeToExecute" for itemName "Package". An assertion then checks that
        /// value is less than MaximumExecutionTime.
        /// </summary>
        private static void AddTimedAction(ITest commonTest, SsisTestSuiteWizardControlViewModel viewModel,
                                           ITestStepAction action, string itemName)
        {
            ITestExecutionTrack track = commonTest.ExecutionTracks[0];
            if (viewModel.ValidateExecutionTime)
            {
                var start = new TimingStartAction();

                track.Steps.Add(start);
                track.Steps.Add(action);
                // RelatedElementUniqueId ties this end step to the matching start step.
                track.Steps.Add(new TimingEndAction
                {
                    RelatedElementUniqueId = start.UniqueId,
                    TargetResourceKey = "Execute" + itemName + "_TimeToExecute",
                });

                commonTest.Assertions.Add(new IntegerComparisonAssertion
                {
                    Name = "Validate " + itemName + " Execution Time",
                    ResourceKey = "Execute" + itemName + "_TimeToExecute",
                    ComparableValueSource = ComparableValueSource.StaticValue,
                    ComparisonValue = viewModel.MaximumExecutionTime,
                    ComparisonMode = IntegerComparisonMode.LessThan
                });
            }
            else
            {
                track.Steps.Add(action);
            }
        }

        /// <summary>
        /// Creates a new editor control and keeps it in m_control so a later ModifyTestSuite call
        /// can read its view model.
        /// </summary>
        public WizardEditor CreateEditor(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
        {
            m_control = new SsisTestSuiteWizardControl(targetSuite, targetGroup, targetTest, m_sourceProvider,
                                                       m_actionProvider);
            return m_control;
        }

        /// <summary>
        /// Throws InvalidOperationException if CreateEditor has not been called or the control's
        /// view model is not the SSIS view model. It then generates one group per package entry, in
        /// the order the view model enumerates them.
        /// </summary>
        public void ModifyTestSuite(ITestSuite targetSuite, ITestGroup targetGroup)
        {
            if (m_control == null)
            {
                throw new InvalidOperationException();
            }

            var viewModel = m_control.ViewModel as SsisTestSuiteWizardControlViewModel;
            if (viewModel == null)
            {
                throw new InvalidOperationException();
            }


            foreach (KeyValuePair<Common.Wrappers.FileSystemObject, byte[]> pair in viewModel.PackageCarbonTrees)
            {
                Common.Wrappers.FileSystemObject fso = pair.Key;
                // Each entry pairs the package's file-system location with its serialized object
                // tree, which is parsed here for every later path query.
                ICarbonObjectRoot cor = CarbonReader.ConvertTree(pair.Value);

                // The package file name, passed through Path.ChangeExtension and NameCleaner,
                // becomes the base for the group, action and test names.
                string baseName =
                    NameCleaner.GetCleanNameWithSpaces(Path.ChangeExtension(fso.Name, string.Empty));

                // Overwrites the targetGroup parameter, so groups are never nested and each
                // package gets a separate "<base> Tests" group.
                targetGroup = new TestGroup { Name = baseName + " Tests" };
                targetSuite.TestGroups.Add(targetGroup);

                PackageReferenceAsset packageAsset = m_assetFactory();
                packageAsset.OriginalItemPath = viewModel.FilePath;
                packageAsset.ConnectionString = viewModel.GenerateConnectionString();
                packageAsset.Source = viewModel.Source;
                packageAsset.Location = fso;
                // Metadata is read from the parsed tree after the location and connection details
                // have been set.
                packageAsset.ReadPackageMetadata(cor);

                targetGroup.Assets.Add(packageAsset);

                // This test exists for every package; SQL and data-flow checks go into it unless
                // per-task tests are requested.
                var test = new Test { Name = "Package Execution" };
                test.ExecutionTracks.Add(new TestExecutionTrack());
                targetGroup.Tests.Add(test);

                // The load step stores the package under "LoadedPackage", the same key the execute
                // and get-properties steps read through PackageHolderKey.
                test.InitializationSteps.Add(new LoadPackageAction
                {
                    TargetResourceKey = "LoadedPackage",
                    PackageReferenceAssetUniqueId = packageAsset.UniqueId
                });

                var executePackage = new ExecutePackageAction
                {
                    Name = "Execute " + baseName,
                    PackageHolderKey = "LoadedPackage",
                    FailOnPackageFailure = true,
                    TargetResourceKey = "PackageReturnCode"
                };
                // "Package" makes the timing resource key "ExecutePackage_TimeToExecute".
                AddTimedAction(test, viewModel, executePackage, "Package");

                if (viewModel.GenerateExecuteSqlTests)
                {
                    // Matches Execute SQL tasks by either of two type names anywhere in the tree.
                    IEnumerable<ICarbonObject> sqlTasks =
                        ObjectPathResolver.FindObjectsByPath(cor, "//[(type()==\"Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask\" || type() == \"Execute SQL Task\")]");
                    foreach (ICarbonObject task in sqlTasks)
                    {
                        // Returns either a new test that runs only this task or the shared package
                        // test, depending on ExecuteIndividualTasks.
                        Test currentTest = CreateOrUseTestForTask(targetGroup, test, viewModel, task,
                                                                  packageAsset.UniqueId);

                        var getProperties = new GetPropertiesAction
                        {
                            Name = "Get Variables For " + NameCleaner.GetCleanNameWithSpaces(task.ObjectName),
                            PackageHolderKey = "LoadedPackage"
                        };

                        // The get-properties step is added only when at least one output variable
                        // resolved, so a task with none adds no empty step.
                        bool hasVariableChecks = false;
                        // Only Output and ReturnValue parameters are considered, because only
                        // those carry values back into package variables.
                        foreach (ICarbonObject parameter in
                            ObjectPathResolver.FindObjectsByPath(task,
                                                                 "./SqlTaskData/[(@ParameterDirection==\"Output\" || @ParameterDirection == \"ReturnValue\")]")
                                              .ToList())
                        {
                            string variableName;

                            if (parameter.Properties.TryGetString("DtsVariableName", out variableName))
                            {
                                // The parameter's DtsVariableName is looked up under Variables,
                                // with the name encapsulated for the path syntax.
                                ICarbonObject variable =
                                    parameter.GetObjectByPath("^Variables/" +
                                                              ObjectPathResolver.GetEncapsulatedObjectName(variableName));

                                // Both RefId, which builds the property path, and DataType, which
                                // picks the CLR type, are required; otherwise the parameter is
                                // skipped.
                                if (variable != null && variable.Properties.HasProperty("RefId") && variable.Properties.HasProperty("DataType"))
                                {
                                    int dataTypeValue;
                                    // An unreadable DataType falls back to TypeCode.Object.
                                    if (!variable.Properties.TryGetInt32("DataType", out dataTypeValue))
                                    {
                                        dataTypeValue = (int)TypeCode.Object;
                                    }

                                    // The integer is cast directly to TypeCode, so 9 becomes
                                    // TypeCode.Int32. Codes that ToTypeInstance rejects with
                                    // ArgumentOutOfRangeException become typeof(object).
                                    var dataType = (TypeCode)dataTypeValue;
                                    Type dataTypeCtxInstance;
                                    try
                                    {
                                        dataTypeCtxInstance = dataType.ToTypeInstance();
                                    }
                                    catch (ArgumentOutOfRangeException)
                                    {
                                        dataTypeCtxInstance = typeof(object);
                                    }

                                    // The cleaned parameter name plus "Value" is the resource key
                                    // shared by the property read and its assertion.
                                    string resourceKey = NameCleaner.GetCleanNameWithSpaces(parameter.ObjectName) + "Value";
                                    // Reads "<RefId>.Value" from the loaded package into
                                    // resourceKey and records the full name of the resolved type.
                                    getProperties.Properties.Add(new PropertyAccessItem(variableName,
                                        variable.Properties.GetString("RefId") +
                                        ".Value",
                                        resourceKey,
                                        dataTypeCtxInstance.FullName));

                                    // Adds one text equality assertion per captured variable,
                                    // reading the same resource key.
                                    currentTest.Assertions.Add(new ScalarComparisonAssertion
                                    {
                                        Name = "Check " + resourceKey,
                                        ResourceKey = resourceKey,
                                        ComparableValueSource = ComparableValueSource.StaticValue,
                                        ComparisonType = ScalarComparisonType.Text,
                                        ComparisonValue = "Value",
                                        EqualityType =
                                            ScalarEqualityType.Equal
                                    });

                                    hasVariableChecks = true;
                                }
                            }
                        }

                        if (hasVariableChecks)
                        {
                            // Appended after the execute step already in the track, so the
                            // variables are read after the task or package has run.
                            currentTest.ExecutionTracks[0].Steps.Add(getProperties);
                        }
                    }
                }

                // Connection assets are added to the group whether or not data flow tests are
                // generated.
                IDictionary<string, ITestAsset> connectionAssets = CreateConnectionAssets(cor);
                foreach (ITestAsset asset in connectionAssets.Values)
                {
                    targetGroup.Assets.Add(asset);
                }

                if (viewModel.GenerateDataFlowTargetTests)
                {
                    IEnumerable<ICarbonObject> dataFlows =
                        ObjectPathResolver.FindObjectsByPath(cor,
                                                             "//[(type()==\"Data Flow Task\") || (type()==\"SSIS.Pipeline\")]");
                    foreach (ICarbonObject dataFlow in dataFlows)
                    {
                        Test dataFlowTest = CreateOrUseTestForTask(targetGroup, test, viewModel, dataFlow,
                                                                   packageAsset.UniqueId);
                        // The filter keeps components that have no output whose IsErrorOut is not
                        // "True". Components with only error outputs, or with no outputs, are
                        // therefore treated as destinations. ToList fixes the set before the loop.
                        IEnumerable<ICarbonObject> components =
                            ObjectPathResolver.FindObjectsByPath(dataFlow,
                                                                 "./DataFlow/Components/[!(./Outputs/[@IsErrorOut!=\"True\"])]")
                                              .ToList();
                        foreach (ICarbonObject component in components)
                        {
                            string baseComponentName =
                                NameCleaner.GetCleanNameWithSpaces(component.ObjectName);


                            // The expected and actual query texts come from resource templates
                            // holding the component name, for the user to fill in.
                            var expectedQuery =
                                new QueryAsset
                                {
                                    Query = string.Format(CultureInfo.CurrentCulture, Strings.SsisTestSuiteWizard_ModifyTestSuite____TODO__Enter_query_to_get_expected_results_for_destination___0__, component.ObjectName),
                                    Name =
                                        string.Format(CultureInfo.CurrentCulture,
                                                      Strings.SsisTestSuiteWizard_ModifyTestSuite_Destination___0___expected_query,
                                                      baseComponentName)
                                };

                            var actualQuery =
                                new QueryAsset
                                {
                                    Query = string.Format(CultureInfo.CurrentCulture, Strings.SsisTestSuiteWizard_ModifyTestSuite____TODO__Enter_query_to_get_actual_results_for_destination___0__, component.ObjectName),
                                    Name =
                                        string.Format(CultureInfo.CurrentCulture, Strings.SsisTestSuiteWizard_ModifyTestSuite_Destination___0___actual_query, baseComponentName)
                                };

                            // If no connection asset is found, both query actions get Guid.Empty
                            // as their connection ID.
                            ITestAsset connectionAsset = GetConnectionAssetForTask(component, connectionAssets);
                            // These keys link each query action's output grid to the grid
                            // comparison assertion below.
                            string expectedResourceKey = "Destination" + baseComponentName + "ExpectedGrid";
                            string actualResourceKey = "Destination" + baseComponentName + "ActualGrid";

                            var expectedExecute = new ExecuteQueryGridAction
                            {
                                Name = "Execute " + baseComponentName + " Expected Query",
                                ConnectionAssetUniqueId = connectionAsset != null ? connectionAsset.UniqueId : Guid.Empty,
                                QueryAssetUniqueId = expectedQuery.UniqueId,
                                DiskBased = true,
                                TargetResourceKey = expectedResourceKey
                            };

                            var actualExecute = new ExecuteQueryGridAction
                            {
                                Name = "Execute " + baseComponentName + " Actual Query",
                                ConnectionAssetUniqueId = connectionAsset != null ? connectionAsset.UniqueId : Guid.Empty,
                                QueryAssetUniqueId = actualQuery.UniqueId,
                                DiskBased = true,
                                TargetResourceKey = actualResourceKey
                            };

                            // The expected query runs before the actual query, in the same track
                            // as the data flow's execution step.
                            dataFlowTest.ExecutionTracks[0].Steps.Add(expectedExecute);
                            dataFlowTest.ExecutionTracks[0].Steps.Add(actualExecute);

                            // The manifest names the two query actions by UniqueId as the left and
                            // right grid providers.
                            var comparisonManifest = new ComparisonManifestAsset
                            {
                                Name = "Destination " + baseComponentName + " Comparison Manifest",
                                LeftGridProviderElementId = expectedExecute.UniqueId,
                                RightGridProviderElementId = actualExecute.UniqueId
                            };

                            dataFlowTest.Assets.Add(expectedQuery);
                            dataFlowTest.Assets.Add(actualQuery);
                            dataFlowTest.Assets.Add(comparisonManifest);

                            // Compares the grid stored under the expected key with the grid stored
                            // under the actual key, using the manifest above.
                            dataFlowTest.Assertions.Add(new GridComparisonAssertion
                            {
                                Name = "Compare Grids",
                                LeftGridResourceKey = expectedResourceKey,
                                RightGridResourceKey = actualResourceKey,
                                ManifestAssetUniqueId = comparisonManifest.UniqueId
                            });
                        }
                    }
                }
            }
        }

        /// <summary>
        /// When ExecuteIndividualTasks is set, builds a separate test for the task: it loads the
        /// package itself, then runs only this task, found by its RefId, with the timing item name
        /// "Task". Otherwise it returns the shared package test unchanged.
        /// </summary>
        private static Test CreateOrUseTestForTask(ITestGroup targetGroup, Test test, SsisTestSuiteWizardControlViewModel viewModel,
                                                   ICarbonObject parentObject, Guid packageAssetId)
        {
            if (viewModel.ExecuteIndividualTasks)
            {
                var executeSql = new Test { Name = NameCleaner.GetCleanNameWithSpaces(parentObject.ObjectName) };
                var track = new TestExecutionTrack();
                executeSql.ExecutionTracks.Add(track);
                // The new test is added to the group before its steps are filled in.
                targetGroup.Tests.Add(executeSql);

                executeSql.InitializationSteps.Add(new LoadPackageAction
                {
                    TargetResourceKey = "LoadedPackage",
                    PackageReferenceAssetUniqueId = packageAssetId
                });

                // The task's RefId becomes the TaskReference that ExecuteTaskAction uses to pick
                // the task inside the loaded package.
                string taskReferenceId = parentObject.Properties.GetString("RefId");

                var executeSqlAction = new ExecuteTaskAction
                {
                    Name = "Execute " + executeSql.Name,
                    PackageHolderKey = "LoadedPackage",
                    FailOnTaskFailure = true,
                    TaskReference = taskReferenceId,
                    TargetResourceKey = "TaskReturnCode"
                };
                // "Task" makes the timing key "ExecuteTask_TimeToExecute". That key is repeated in
                // each per-task test but stays separate because each test has its own track and
                // assertions.
                AddTimedAction(executeSql, viewModel, executeSqlAction, "Task");
                return executeSql;
            }
            return test;
        }
    }
}
