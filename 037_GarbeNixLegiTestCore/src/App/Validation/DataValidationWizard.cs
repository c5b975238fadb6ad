/*
 * Builds a SQL data validation test from a wizard editor. CreateEditor creates the editor control
 * and keeps it in a field. ModifyTestSuite then builds a new test in the group, or ModifyTest
 * extends an existing test, and each reads the editor's view model. Both hand off to the private
 * static ModifyTest, which adds a query asset, resolves or creates a connection, and appends a
 * query-execution step to the first execution track. It then adds the view model's validation
 * manifest and a grid assertion tied to that step's output. CreateEditor must run before either
 * modify method, or they throw InvalidOperationException.
 */
using System;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Core.Wizards;

namespace App.Validation
{
    internal class DataValidationWizard : ITestSuiteModifierWizard, ITestSuiteWizard, ITestModifierWizard
    {
        /// <summary>
        /// Vector path data handed to the factory as the wizard's icon argument.
        /// </summary>
        private const string IconPathData = "M72.863999,81.420998 L72.863999,107.999 58.530999,106.221 C59.846001,103.65 61.458001,100.587 63.284001,97.288002 L63.394001,97.302002 63.394001,97.088997 C66.160004,92.101997 69.406998,86.589996 72.863999,81.420998 z M78.050568,37.945381 C79.050515,37.927574 79.960717,38.072186 80.720002,38.384998 84.192002,39.817001 90.257004,43.098 84.945,51.029999 82.654999,54.448002 72.511002,63.976002 64.597001,75.792999 54.144001,91.407997 45.689999,109.655 45.689999,109.655 45.689999,109.655 37.146,101.863 29.404,97.070999 21.662001,92.278999 20.045001,85.361 22.508,81.07 25.359,76.103996 32.793999,78.996002 36.577,83.093002 40.358002,87.190002 44.998002,98.052002 44.998002,98.052002 44.998002,98.052002 48.729001,82.097 54.449002,68.278999 58.949002,57.389999 62.756001,49.134998 66.690003,44.088001 69.763436,40.144253 74.479332,38.008972 78.050568,37.945381 z M72.862999,0 L72.862999,28.653 C69.519997,29.523001 66.247002,31.167 63.394001,33.386002 L63.394001,10.392001 9.4650006,15.364 9.4650006,34.807999 63.155999,33.57 C61.543999,34.853001 60.068001,36.316002 58.803002,37.939999 57.369999,39.777 55.986,41.898998 54.616002,44.290001 L9.4650006,44.624001 9.4650006,61.782001 45.736,63.186001 C45.561001,63.606998 45.386002,64.025002 45.209,64.455002 44.001,67.373001 42.893002,70.358002 41.873002,73.281998 L40.446,73.205002 C36.926999,70.584 32.270001,68.447998 27.226,68.447998 23.414,68.447998 19.98,69.691002 17.284001,71.953003 L9.4650006,71.529999 9.4650006,90.627998 12.339999,90.983002 C13.385001,94.552002 15.432001,98.105003 18.636,101.272 L0,98.959999 0,6.7379994 z";

        /// <summary>
        /// Set by CreateEditor and read by both public modify methods, so each modification uses
        /// whichever editor was created last.
        /// </summary>
        private GridValidationTestSuiteWizardControl wizardControlModel;

        public DataValidationWizard()
        {

        }

        /// <summary>
        /// The lambda gives the factory a fresh DataValidationWizard per use, so editor state is
        /// never shared between wizard runs.
        /// </summary>
        public static ITestSuiteWizardFactory CreateFactory()
        {
            return new TestSuiteWizardFactory("Data Validation", SqlTestCategory.Instance, () => new DataValidationWizard(), IconPathData);
        }
        
        /// <summary>
        /// The control is stored before it is returned so the later modify call can read the user's
        /// choices from its view model.
        /// </summary>
        public WizardEditor CreateEditor(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
        {
            wizardControlModel = new GridValidationTestSuiteWizardControl(targetSuite, targetGroup, targetTest);
            return wizardControlModel;
        }

        public void ModifyTest(ITest targetTest)
        {
            if (targetTest == null)
            {
                throw new ArgumentNullException("targetTest");
            }
            // Owning group and suite are required because the shared ModifyTest searches both for
            // a reusable connection asset.
            if (wizardControlModel == null || targetTest.OwningGroup == null || targetTest.OwningGroup.OwningSuite == null)
            {
                throw new InvalidOperationException();
            }
            var viewModel = wizardControlModel.ViewModel as GridValidationTestSuiteWizardControlViewModel;
            if (viewModel == null)
            {
                throw new InvalidOperationException();
            }
            // The shared ModifyTest appends to ExecutionTracks.First(), which would throw on an
            // empty collection, so a track is created first.
            if (targetTest.ExecutionTracks.Count == 0)
            {
                targetTest.ExecutionTracks.Add(new TestExecutionTrack());
            }

            ModifyTest(targetTest.OwningGroup.OwningSuite, targetTest.OwningGroup, targetTest, viewModel);
        }

        public void ModifyTestSuite(ITestSuite targetSuite, ITestGroup targetGroup)
        {
            if (targetSuite == null)
            {
                throw new ArgumentNullException("targetSuite");
            }
            if (targetGroup == null)
            {
                throw new ArgumentNullException("targetGroup");
            }
            if (wizardControlModel == null)
            {
                throw new InvalidOperationException();
            }
            var viewModel = wizardControlModel.ViewModel as GridValidationTestSuiteWizardControlViewModel;
            if (viewModel == null)
            {
                throw new InvalidOperationException();
            }
            var newTest = new Test()
            {
                Name = Strings.GridValidationTestSuiteWizard_ModifyTestSuite_Validation_Test
            };
            // The new test takes the group's asset path rather than having its own.
            newTest.Assets.AssetPath = targetGroup.Assets.AssetPath;
            newTest.ExecutionTracks.Add(new TestExecutionTrack());

            ModifyTest(targetSuite, targetGroup, newTest, viewModel);
            // The test is added only after it is fully populated, so an exception while building
            // it leaves the group's test list untouched.
            targetGroup.Tests.Add(newTest);

        }

        /// <summary>
        /// Asset order matters: the query and connection assets exist before the action that
        /// references their UniqueIds, and the action exists before the manifest that references
        /// its UniqueId.
        /// </summary>
        private static void ModifyTest(ITestAssetContainer targetSuite, ITestAssetContainer targetGroup, ITest test, GridValidationTestSuiteWizardControlViewModel viewModel)
        {
            var queryAsset = new QueryAsset() { Query = viewModel.Query, Name = Strings.GridValidationTestSuiteWizard_ModifyTest_Query };
            test.Assets.Add(queryAsset);
            
            var connectionAssetId = CreateConnection(targetSuite, targetGroup, viewModel, test);

            var queryGridAction = new ExecuteQueryGridAction()
            {
                Name = Strings.GridValidationTestSuiteWizard_ModifyTest_Execute_Query,
                ConnectionAssetUniqueId = connectionAssetId,
                QueryAssetUniqueId = queryAsset.UniqueId,
                DiskBased = viewModel.DiskBased,
                TargetResourceKey = "SqlTest_Query"
            };
            test.ExecutionTracks.First().Steps.Add(queryGridAction);

            CreateManifest(viewModel, test, "SqlTest_Query", queryGridAction.UniqueId);
        }

        private static void CreateManifest(GridValidationTestSuiteWizardControlViewModel viewModel, ITest test, string gridResourceKey, Guid gridLoaderElementId)
        {
            // The manifest configured in the editor is attached to the test as an asset, and the
            // assertion refers to it only by UniqueId.
            var validationManifest = viewModel.Asset;
            // Points the manifest at the query action, identified by its UniqueId, as the element
            // that supplies the grid.
            validationManifest.GridProviderElementId = gridLoaderElementId;
            validationManifest.Name = Strings.GridValidationTestSuiteWizard_CreateManifest_Validation_Manifest;
            test.Assets.Add(validationManifest);
            
            var validationTest = new GridValidationAssertion()
            {
                Name = Strings.GridValidationTestSuiteWizard_CreateManifest_Validate_Grid,
                GridResourceKey = gridResourceKey,
                ValidationManifestUniqueId = validationManifest.UniqueId
            };
            test.Assertions.Add(validationTest);
        }

        /// <summary>
        /// The connection is resolved in three tiers: the editor's selected connection, then a
        /// matching asset in the suite or group, then a newly created asset on the test.
        /// </summary>
        private static Guid CreateConnection(ITestAssetContainer targetSuite, ITestAssetContainer targetGroup, GridValidationTestSuiteWizardControlViewModel viewModel,
            ITestAssetContainer test)
        {
            Guid connectionId;
            // If IsExistingConnection is set but nothing is selected, control falls through to the
            // matching and creation path instead of failing.
            if (viewModel.IsExistingConnection && viewModel.SelectedConnection != null)
            {
                connectionId = viewModel.SelectedConnection.UniqueId;
            }
            else
            {
                // Suite assets are searched before group assets, so when both hold a match the
                // suite's asset wins. Both the connection string and the provider name are
                // compared case-insensitively, so "Server=A" matches "server=a".
                var existingConnection = targetSuite.Assets.OfType<ConnectionAsset>()
                    .Concat(targetGroup.Assets.OfType<ConnectionAsset>())
                    .FirstOrDefault(existing => string.Equals(existing.ConnectionString, viewModel.ConnectionString, StringComparison.OrdinalIgnoreCase) &&
                                                string.Equals(existing.ProviderInvariantName, viewModel.ProviderName, StringComparison.OrdinalIgnoreCase));
                if (existingConnection != null)
                {
                    connectionId = existingConnection.UniqueId;
                }
                else
                {
                    var connectionAsset = new ConnectionAsset()
                    {
                        Name = Strings.GridValidationTestSuiteWizard_CreateConnection_Connection,
                        ConnectionString = viewModel.ConnectionString,
                        ProviderInvariantName = viewModel.ProviderName
                    };
                    // The new asset goes on the test, not the suite or group, so a later wizard
                    // run cannot find it through the search above and will create another.
                    test.Assets.Add(connectionAsset);
                    connectionId = connectionAsset.UniqueId;
                }
            }
            return connectionId;
        }

        public bool RequiresTargetGroup
        {
            get
            {
                // Always true, which matches ModifyTestSuite throwing when targetGroup is null.
                return true;
            }
        }
    }
}
