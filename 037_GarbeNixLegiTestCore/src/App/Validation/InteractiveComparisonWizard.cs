/*
 * Builds and edits grid comparison tests. Each test holds two loader actions that run an expected
 * (left) query and an actual (right) query, a comparison manifest asset, and a
 * GridComparisonAssertion that compares the two grids they emit by resource key. A new test starts
 * in CreateEditor, which stores the editor control in _editorControl. The instance ModifyTest or
 * ModifyTestSuite then reads a DataComparisonInfo back from that control's view model and passes
 * it to the static ModifyTest. Existing tests go through Modify, which rebuilds a
 * DataComparisonInfo from the assertion and passes it to ModifyExistingAction; by default that
 * shows a dialog and, on confirmation, calls the same static ModifyTest.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.UI.Dialog;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Wizards.InteractiveComparison;
using GarbeNix.LegiTest.Core.Properties;

namespace App.Validation
{
    internal class InteractiveComparisonWizard : ITestSuiteWizard, ITestModifierWizard, ITestSuiteModifierWizard
    {
        #region Private Constants

        /// <summary>
        /// Vector path data handed to TestSuiteWizardFactory as this wizard's icon, along with the
        /// display name, category and Create delegate.
        /// </summary>
        private const string WizardIconGeometry =
                                               @"M12.187,4.5C10.687,4.5 9.087,5 7.787,5.899 4.687,8.099 4.087,12.199 6.587,15 9.087,17.799 13.687,18.299 16.887,16.099 20.087,13.899 20.587,9.799 18.087,7 16.687,5.399 14.587,4.599 12.487,4.5z M12.387,0L12.687,0C16.287,0.099 19.787,1.5 22.087,4.199 25.587,8.099 25.587,13.5 22.387,17.399L31.987,28.299 26.787,32 17.187,21.099C12.187,23 6.187,21.799 2.687,17.799 -1.612,13 -0.612,6.099 4.687,2.399 6.987,0.799 9.687,0 12.387,0z";

        #endregion Private Constants

        #region Private Members

        /// <summary>
        /// Set only by CreateEditor. The instance ModifyTest and ModifyTestSuite read their
        /// comparison data from its view model and throw InvalidOperationException while it is
        /// null, so CreateEditor must run first on the same instance.
        /// </summary>
        private InteractiveComparisonWizardControl _editorControl;

        #endregion Private Members

        #region Wizard Setup

        /// <summary>
        /// Registers the wizard under the data management category; the factory calls Create
        /// whenever it needs a fresh instance.
        /// </summary>
        public static ITestSuiteWizardFactory CreateWizardFactory()
        {
            return new TestSuiteWizardFactory(Strings.InteractiveComparisonTestSuiteWizard_CreateFactory_Interactive_Comparison,
                                                DataManagementTestCategory.Instance, Create, WizardIconGeometry);
        }

        private static ITestSuiteWizard Create()
        {
            return new InteractiveComparisonWizard();
        }

        #endregion Wizard Setup

        /// <summary>
        /// Assigns the static ModifyExistingAction, so every construction resets it to
        /// ShowWizardAndModify and replaces any other delegate assigned earlier.
        /// </summary>
        public InteractiveComparisonWizard()
        {
            ModifyExistingAction = ShowWizardAndModify;
        }

        /// <summary>
        /// Gets or sets the Modify existing action.
        /// </summary>
        /// <value>The Modify existing action.</value>
        internal static Action<ITestSuite, ITestGroup, ITest, DataComparisonInfo> ModifyExistingAction { get; set; }

        #region ITestSuiteWizard Members

        /// <summary>
        /// Starts a new comparison with no manifest and no expected or actual source, only the
        /// connections already present in the suite, group and test. Offered provider types are the
        /// registered assets that implement IGridDataProvider, and new connections are edited
        /// against targetSuite. The shadow test is attached before the control is built so the
        /// control receives complete info.
        /// </summary>
        public WizardEditor CreateEditor(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
        {
            var connections = GetInitialConnections(targetSuite, targetGroup, targetTest);
            var comparisonInfo = new DataComparisonInfo(null, connections, null, null, x => CreateNewConnection(targetSuite, x),
                                                        ElementManager.Assets.Where(x => x.Implements<IGridDataProvider>()));
            CreateAndAssignShadowTest(targetSuite, targetGroup, targetTest, comparisonInfo);

            _editorControl = new InteractiveComparisonWizardControl(targetSuite, targetGroup, targetTest, comparisonInfo);
            return _editorControl;
        }

        /// <summary>
        /// Gives the wizard a copy of the target suite, made by an XML round trip, plus a matching
        /// group and test inside it. Group and test are matched by UniqueId. When the target is
        /// null or has no match, a placeholder is created: with targetTest null, no UniqueId equals
        /// null, so a new "Shadow Test" is added. Asset paths are copied from the targets, falling
        /// back to the suite's path, so the copy resolves asset files from the same locations.
        /// </summary>
        private static void CreateAndAssignShadowTest(ITestSuite targetSuite, ITestAssetContainer targetGroup, ITestAssetContainer targetTest, DataComparisonInfo dataComparisonInfo)
        {
            var shadowSuite = new TestSuite
                {
                    Name = "Shadow Suite"
                };

            // Copy the data from the target suite back to the shadow due to the fact that the shadow suite is largely here to gather assets
            // and then store them back into the suite.
            shadowSuite.FromXElement(targetSuite.ToXElement());
            var uniqueId = targetSuite.Assets.AssetPath;
            shadowSuite.Assets.AssetPath = uniqueId;

            // A null targetGroup yields a null id, which matches no group, so the placeholder
            // branch runs.
            var shadowGroup = shadowSuite.TestGroups.FirstOrDefault(x => x.UniqueId == targetGroup?.UniqueId);

            if (shadowGroup == null)
            {
                shadowGroup = new TestGroup
                {
                    Name = "Shadow Group"
                };

                shadowSuite.TestGroups.Add(shadowGroup);
            }

            // Falls back to the suite's asset path when there is no target group or it has no
            // asset collection.
            shadowGroup.Assets.AssetPath = targetGroup?.Assets?.AssetPath ?? uniqueId;

            var shadowTest = shadowGroup.Tests.FirstOrDefault(x => x.UniqueId == targetTest?.UniqueId);

            if (shadowTest == null)
            {
                shadowTest = new Test
                {
                    Name = "Shadow Test"
                };

                // Gives the placeholder test an execution track so steps have somewhere to go.
                shadowTest.ExecutionTracks.Add(new TestExecutionTrack());

                shadowGroup.Tests.Add(shadowTest);
            }

            shadowTest.Assets.AssetPath = targetTest?.Assets?.AssetPath ?? uniqueId;
            dataComparisonInfo.ShadowTest = shadowTest;
        }

        /// <summary>
        /// Edits a newly chosen provider in the asset editor dialog. Returns a wrapper only when
        /// the dialog result is true; cancelling (false or null) returns null, so the caller adds
        /// no connection.
        /// </summary>
        private static ConnectionWrapper CreateNewConnection(ITestSuite targetSuite, IGridDataProvider dataProvider)
        {
            // We need to create a temporary test suite here to inject the new connection into so that we always generate unique names.
            var testSuite = new TestSuite();

            testSuite.Assets.Add(dataProvider);

            var dialog = new AssetEditorDialog(targetSuite, dataProvider);
            dialog.NameTextBox.Focus();

            var dialogResult = dialog.ShowVsDialog();

            // ShowVsDialog yields a nullable bool, hence the null check before the cast.
            return dialogResult != null && (bool)dialogResult ? new ConnectionWrapper(dataProvider) : null;
        }

        /// <summary>
        /// Collects grid data providers from suite, group and test, in that order, skipping null
        /// containers and keeping duplicates. The Select is deferred, so each enumeration wraps the
        /// providers in new ConnectionWrapper objects; Modify calls ToList so all its lookups share
        /// one set.
        /// </summary>
        private static IEnumerable<ConnectionWrapper> GetInitialConnections(ITestAssetContainer suite, ITestAssetContainer group, ITestAssetContainer test)
        {
            var connections = new List<IGridDataProvider>();

            if (suite != null)
            {
                suite.Assets.OfType<IGridDataProvider>().Each(connections.Add);
            }

            if (group != null)
            {
                group.Assets.OfType<IGridDataProvider>().Each(connections.Add);
            }

            if (test != null)
            {
                test.Assets.OfType<IGridDataProvider>().Each(connections.Add);
            }

            return connections.Select(x => new ConnectionWrapper(x));
        }

        #endregion

        /// <summary>
        /// Opens the editor for the single grid comparison in the owning suite that uses this
        /// manifest. With no owning suite it returns silently. If two assertions reference the
        /// manifest, or none does, it shows an error dialog and stops; only exactly one match
        /// reaches Modify(assertion).
        /// </summary>
        public static void Modify(ComparisonManifestAsset asset)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            var suite = asset.EffectiveOwningSuite();

            if (suite == null)
            {
                return;
            }

            var assertions = suite.GetAllElements()
                                  .OfType<GridComparisonAssertion>()
                                  .Where(x => x.ManifestAssetUniqueId == asset.UniqueId)
                                  .ToList();

            if (assertions.Count > 1)
            {
                VsDialogProviderFactory.CreateDialogProvider(Strings.InteractiveComparisonTestSuiteWizard_Modify_Comparison_manifest)
                                       .ShowError(Strings.InteractiveComparisonTestSuiteWizard_Modify_Multiple_uses_detected,
                                                  Strings.InteractiveComparisonTestSuiteWizard_Modify_This_comparison_manifest_is_used_in_more_than_one_grid_comparison__Please_navigate_to_the_assertion_you_want_to_edit__and_use_the_quick_action_there_);

                return;
            }

            if (assertions.Count < 1)
            {
                VsDialogProviderFactory.CreateDialogProvider(Strings.InteractiveComparisonTestSuiteWizard_Modify_Comparison_manifest)
                                       .ShowError(Strings.InteractiveComparisonTestSuiteWizard_Modify_Manifest_unused,
                                                  Strings.InteractiveComparisonTestSuiteWizard_Modify_This_comparison_manifest_is_not_used_by_any_grid_comparison__Please_use_the_interactive_comparison_editor_to_create_a_new_test_);
                return;
            }

            Modify(assertions[0]);
        }

        /// <summary>
        /// Rebuilds the wizard state from an existing assertion and hands it to
        /// ModifyExistingAction. It returns silently unless suite, group and test are all found.
        /// Left maps to expected and right maps to actual throughout. Each side's connection is the
        /// first connection whose asset id the loader uses. Missing loaders, connections or queries
        /// become Guid.Empty ids and null queries, and timeouts fall back to 30.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Complexity from null conditional operator")]
        public static void Modify(GridComparisonAssertion assertion)
        {
            if (assertion == null)
            {
                throw new ArgumentNullException("assertion");
            }

            var suite = assertion.EffectiveOwningSuite();
            var group = assertion.EffectiveOwningGroup();
            var test = assertion.OwningTest;

            if (suite == null || group == null || test == null)
            {
                return;
            }

            var connections = GetInitialConnections(suite, group, test).ToList();

            // The left loader is the first action whose generated resources include the
            // assertion's left grid key; it is null when no action emits that key.
            var loaderLeft = test.GetAllElements()
                                 .OfType<TestStepAction>()
                                 .FirstOrDefault(x => x.GeneratedTestResources.Any(resource => resource.ResourceKey == assertion.LeftGridResourceKey));

            var loaderRight = test.GetAllElements()
                                 .OfType<TestStepAction>()
                                  .FirstOrDefault(x => x.GeneratedTestResources.Any(resource => resource.ResourceKey == assertion.RightGridResourceKey));

            ComparisonManifestAsset manifest;
            QueryAsset queryLeft;
            QueryAsset queryRight;

            FindAsset<ComparisonManifestAsset>(assertion.ManifestAssetUniqueId, suite, group, test, out manifest);
            // The provider derives the query asset id from the loader's own settings; Guid.Empty
            // is used when the loader or its connection is not found.
            FindAsset<QueryAsset>(connections.FirstOrDefault(x => loaderLeft != null && loaderLeft.GetUsedAssetUniqueIds().Contains(x.ConnectionAssetId))?.DataProvider.GetQueryUniqueId(loaderLeft) ??
                                  Guid.Empty, suite, group, test, out queryLeft);

            FindAsset<QueryAsset>(connections.FirstOrDefault(x => loaderRight != null && loaderRight.GetUsedAssetUniqueIds().Contains(x.ConnectionAssetId))?.DataProvider.GetQueryUniqueId(loaderRight) ??
                                  Guid.Empty, suite, group, test, out queryRight);

            // Query text is null when no query asset was found, and QueryId is then Guid.Empty;
            // ModifyTest treats a blank query as having no query asset.
            var expectedDataInfo = new DataComparisonSourceInfo(null, queryLeft?.Query, connections.FirstOrDefault(x => loaderLeft != null && loaderLeft.GetUsedAssetUniqueIds().Contains(x.ConnectionAssetId))) { QueryId = queryLeft == null ? Guid.Empty : queryLeft.UniqueId };
            var actualDataInfo = new DataComparisonSourceInfo(null, queryRight?.Query, connections.FirstOrDefault(x => loaderRight != null && loaderRight.GetUsedAssetUniqueIds().Contains(x.ConnectionAssetId))) { QueryId = queryRight == null ? Guid.Empty : queryRight.UniqueId };

            // Ignore flags are copied with the left/right to expected/actual renaming. IsDiskBased
            // is read from the left loader only and later applied to both loaders.
            var comparisonInfo = new DataComparisonInfo(manifest?.Manifest,
                                                        connections,
                                                        expectedDataInfo, actualDataInfo, x => CreateNewConnection(suite, x),
                                                        ElementManager.Assets.Where(x => x.Implements<IGridDataProvider>()))
                                 {
                                     ComparisonAssertionId = assertion.UniqueId,
                                     ActualGridLoaderId = loaderRight?.UniqueId ?? Guid.Empty,
                                     ExpectedGridLoaderId = loaderLeft?.UniqueId ?? Guid.Empty,
                                     IgnoreActualOnlyRows = assertion.IgnoreRightOnlyRows,
                                     IgnoreAggregatesOutOfTolerance = assertion.IgnoreAggregates,
                                     IgnoreDifferentRows = assertion.IgnoreDifferentRows,
                                     IgnoreExpectedOnlyRows = assertion.IgnoreLeftOnlyRows,
                                     ComparisonManifestId = manifest?.UniqueId ?? Guid.Empty,
                                     IsDiskBased = connections.FirstOrDefault(x => loaderLeft != null && loaderLeft.GetUsedAssetUniqueIds().Contains(x.ConnectionAssetId))?.DataProvider.GetIsDiskBased(loaderLeft) ?? false,
                                     ExpectedTimeout = connections.FirstOrDefault(x => loaderLeft != null && loaderLeft.GetUsedAssetUniqueIds().Contains(x.ConnectionAssetId))?.DataProvider.GetTimeout(loaderLeft) ?? 30,
                                     ActualTimeout = connections.FirstOrDefault(x => loaderRight != null && loaderRight.GetUsedAssetUniqueIds().Contains(x.ConnectionAssetId))?.DataProvider.GetTimeout(loaderRight) ?? 30
                                 };
            
            // The edit dialog needs the shadow copy, just as CreateEditor does.
            CreateAndAssignShadowTest(suite, group, test, comparisonInfo);

            ModifyExistingAction(suite, group, test, comparisonInfo);

            // Revalidate suite because its likely a change is addressing the validation issue
            assertion.EffectiveOwningSuite()?.Revalidate();
        }

        /// <summary>
        /// Default ModifyExistingAction. Changes are written to the test only when the dialog
        /// returns true; any other result leaves the test untouched.
        /// </summary>
        private static void ShowWizardAndModify(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest, DataComparisonInfo comparisonInfo)
        {
            var dialog = new InteractiveComparisonDialog(targetSuite, targetGroup, targetTest, comparisonInfo);

            if (dialog.ShowVsDialog() == true)
            {
                ModifyTest(targetSuite, targetGroup, targetTest, dialog.CreateDataComparisonInfo());
            }
        }

        /// <summary>
        /// Gets if this wizard requires a target group.
        /// </summary>
        public bool RequiresTargetGroup => true;

        #region ITestModify Members

        /// <summary>
        /// Writes the editor's result into an existing test. It needs a prior CreateEditor call, a
        /// test that sits in a group inside a suite, and a view model of the expected type that
        /// produces non-null info; otherwise it throws InvalidOperationException.
        /// </summary>
        public void ModifyTest(ITest targetTest)
        {
            if (targetTest == null)
            {
                throw new ArgumentNullException("targetTest");
            }

            if (_editorControl == null || targetTest.OwningGroup?.OwningSuite == null)
            {
                throw new InvalidOperationException();
            }

            var viewModel = _editorControl.ViewModel as InteractiveComparisonTestSuiteWizardControlViewModel;

            if (viewModel == null)
            {
                throw new InvalidOperationException();
            }

            var comparisonInfo = viewModel.InnerControlViewModel?.CreateDataComparisonInfo();

            if (comparisonInfo == null)
            {
                throw new InvalidOperationException();
            }

            ModifyTest(targetTest.OwningGroup.OwningSuite, targetTest.OwningGroup, targetTest, comparisonInfo);
        }

        #endregion

        #region ITestSuiteModifyWizard Members

        /// <summary>
        /// Writes the editor's result into a new "Comparison Test" that uses the group's asset
        /// path, so its assets sit beside the group's. The test is populated first and added to the
        /// group last; the group is passed explicitly so asset lookups still search it.
        /// </summary>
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

            if (_editorControl == null)
            {
                throw new InvalidOperationException();
            }

            var viewModel = _editorControl.ViewModel as InteractiveComparisonTestSuiteWizardControlViewModel;

            if (viewModel == null)
            {
                throw new InvalidOperationException();
            }

            var comparisonInfo = viewModel.InnerControlViewModel?.CreateDataComparisonInfo();

            if (comparisonInfo == null)
            {
                throw new InvalidOperationException();
            }

            var test = new Test { Name = "Comparison Test" };

            test.Assets.AssetPath = targetGroup.Assets.AssetPath;
            ModifyTest(targetSuite, targetGroup, test, comparisonInfo);

            targetGroup.Tests.Add(test);
        }

        #endregion

        /// <summary>
        /// Returns the first asset of type T with this id, searching suite, group, then test, and
        /// loads its content if it is not yet loaded. When none is found, a new T with the given
        /// name is added at the test level.
        /// </summary>
        private static T CreateOrFindAsset<T>(Guid uniqueId, string name, ITestAssetContainer targetSuite, ITestAssetContainer targetGroup, ITestAssetContainer test)
                where T : ITestAsset, new()
        {
            T asset;

            if (FindAsset<T>(uniqueId, targetSuite, targetGroup, test, out asset))
            {
                if (!asset.IsContentLoaded)
                {
                    asset.OwningCollection?.ReadContentFor(asset);
                }

                return asset;
            }

            var newAsset = new T { Name = name };
            asset = newAsset;
            test.Assets.Add(asset);

            return asset;
        }

        /// <summary>
        /// Searches suite, group, then test, and returns the first asset with this id whose type is
        /// T. An asset of another type with the same id does not stop the search. Null containers
        /// are skipped. On failure it returns false with a default value.
        /// </summary>
        private static bool FindAsset<T>(Guid uniqueId, ITestAssetContainer targetSuite, ITestAssetContainer targetGroup, ITestAssetContainer test, out T asset)
                where T : ITestAsset
        {
            var suiteAsset = targetSuite?.Assets.Get(uniqueId);

            if (suiteAsset is T)
            {
                asset = (T)suiteAsset;
                return true;
            }

            var groupAsset = targetGroup?.Assets.Get(uniqueId);

            if (groupAsset is T)
            {
                asset = (T)groupAsset;
                return true;
            }

            var testAsset = test?.Assets.Get(uniqueId);

            if (testAsset is T)
            {
                asset = (T)testAsset;
                return true;
            }

            asset = default(T);
            return false;
        }

        /// <summary>
        /// Writes a DataComparisonInfo into the test, reusing elements found by id and creating
        /// missing ones. Order matters: query and connection assets come first, then the loaders
        /// that reference their ids, then the manifest that references the loader ids, and finally
        /// the assertion that references the manifest and resource keys.
        /// </summary>
        public static void ModifyTest(ITestAssetContainer targetSuite, ITestAssetContainer targetGroup, ITest test, DataComparisonInfo comparisonInfo)
        {
            var leftQueryAsset = CreateOrFindQuery(targetSuite, targetGroup, test, comparisonInfo.Expected, Strings.InteractiveComparisonTestSuiteWizard_ModifyTest_Expected_Query);
            var rightQueryAsset = CreateOrFindQuery(targetSuite, targetGroup, test, comparisonInfo.Actual, Strings.InteractiveComparisonTestSuiteWizard_ModifyTest_Actual_Query);
            var leftProvider = comparisonInfo.Expected.Connection?.DataProvider;
            var rightProvider = comparisonInfo.Actual.Connection?.DataProvider;

            // Keep a list of available keys to ensure we don't end up with a dead assertion
            var comparisonAssertion = new GridComparisonAssertion();
            // A temporary assertion is added so GetAvailableTestResources reports what an
            // assertion in this test can see; it is removed again at once. Resources emitted by
            // the two loaders being edited are excluded, so their current keys count as free and
            // can be reused.
            test.Assertions.Add(comparisonAssertion);

            var resourceKeys =
                    comparisonAssertion.GetAvailableTestResources()
                                       .Where(x => comparisonInfo.ExpectedGridLoaderId != x.EmittingElement?.UniqueId &&
                                                     comparisonInfo.ActualGridLoaderId != x.EmittingElement?.UniqueId)
                                       .Select(x => x.ResourceKey)
                                       .ToList();

            test.Assertions.Remove(comparisonAssertion);

            // Returns the base name unless another element already emits it, in which case it
            // returns a variant that is not in the list.
            var resourceKeyLeft = NamedComponentExtensions.GetUniqueString("SqlTest_LeftQuery", resourceKeys);
            var resourceKeyRight = NamedComponentExtensions.GetUniqueString("SqlTest_RightQuery", resourceKeys);

            // Create or update connection assets
            var ddLeft = CreateOrFindConnection(targetSuite, targetGroup, test, comparisonInfo.Expected, leftProvider?.Name);
            // A side without a connection yields null, and its loader then receives Guid.Empty as
            // its connection id.
            var ddRight = CreateOrFindConnection(targetSuite, targetGroup, test, comparisonInfo.Actual, rightProvider?.Name);

            // Create & add/find loaders
            var loaderLeft = CreateLoaderAction(test, Strings.InteractiveComparisonTestSuiteWizard_ModifyTest_Execute_Expected_Query, comparisonInfo.ExpectedGridLoaderId, comparisonInfo.Expected, leftProvider);

            // Runs after CreateLoaderAction, so values the provider writes here (connection,
            // query, timeout, disk flag, resource key) override anything copied from data.Action.
            SetLoaderProperties(loaderLeft, comparisonInfo, ddLeft?.UniqueId ?? Guid.Empty, leftQueryAsset?.UniqueId ?? Guid.Empty, resourceKeyLeft, leftProvider, comparisonInfo.ExpectedTimeout);

            // The right loader is created after the left one, so when both are new they land on
            // different tracks (see CreateLoaderAction).
            var loaderRight = CreateLoaderAction(test, Strings.InteractiveComparisonTestSuiteWizard_ModifyTest_Execute_Actual_Query, comparisonInfo.ActualGridLoaderId, comparisonInfo.Actual, rightProvider);

            SetLoaderProperties(loaderRight, comparisonInfo, ddRight?.UniqueId ?? Guid.Empty, rightQueryAsset?.UniqueId ?? Guid.Empty, resourceKeyRight, rightProvider, comparisonInfo.ActualTimeout);

            // Create/Modify the manifest asset
            var assetManifest = CreateOrFindAsset<ComparisonManifestAsset>(comparisonInfo.ComparisonManifestId, Strings.InteractiveComparisonTestSuiteWizard_ModifyTest_Comparison_Manifest, targetSuite, targetGroup, test);

            // Both column lists are cleared before refilling so stale columns do not remain; a
            // null Columns leaves the list empty. The loader ids link the manifest to the grids it
            // describes.
            assetManifest.Manifest = comparisonInfo.Manifest;
            assetManifest.LeftGridProviderElementId = loaderLeft?.UniqueId ?? Guid.Empty;
            assetManifest.RightGridProviderElementId = loaderRight?.UniqueId ?? Guid.Empty;
            assetManifest.LeftColumns.Clear();
            comparisonInfo.Expected.Columns?.Each(assetManifest.LeftColumns.Add);
            assetManifest.RightColumns.Clear();
            comparisonInfo.Actual.Columns?.Each(assetManifest.RightColumns.Add);
            // An assertion is found only by the id carried in comparisonInfo; a new comparison has
            // no match, so one is created.
            var comparisonAssert = test.GetAllElements().OfType<GridComparisonAssertion>().FirstOrDefault(x => x.UniqueId == comparisonInfo.ComparisonAssertionId);

            if (comparisonAssert == null)
            {
                comparisonAssert = new GridComparisonAssertion { Name = Strings.InteractiveComparisonTestSuiteWizard_ModifyTest_Compare_Grids };
                test.Assertions.Add(comparisonAssert);
            }

            // The keys tie the assertion to the grids emitted by the loaders: left is expected and
            // right is actual.
            comparisonAssert.LeftGridResourceKey = resourceKeyLeft;
            comparisonAssert.RightGridResourceKey = resourceKeyRight;
            comparisonAssert.ManifestAssetUniqueId = assetManifest.UniqueId;
            comparisonAssert.IgnoreRightOnlyRows = comparisonInfo.IgnoreActualOnlyRows;
            comparisonAssert.IgnoreAggregates = comparisonInfo.IgnoreAggregatesOutOfTolerance;
            comparisonAssert.IgnoreDifferentRows = comparisonInfo.IgnoreDifferentRows;
            comparisonAssert.IgnoreLeftOnlyRows = comparisonInfo.IgnoreExpectedOnlyRows;
        }

        /// <summary>
        /// Returns null when the side has no connection. An asset already found by ConnectionId at
        /// any level is returned unchanged, keeping its current name. Otherwise the provider itself
        /// is added at the test level under the given name, and its content is written.
        /// </summary>
        private static ITestAsset CreateOrFindConnection(ITestAssetContainer targetSuite, ITestAssetContainer targetGroup, ITestAssetContainer test, DataComparisonSourceInfo data, string name)
        {
            if (data.Connection == null)
            {
                return null;
            }

            ITestAsset asset;

            if (FindAsset<ITestAsset>(data.ConnectionId, targetSuite, targetGroup, test, out asset))
            {
                return asset;
            }

            asset = data.Connection.DataProvider;
            asset.Name = name;

            test.Assets.Add(asset);
            test.Assets.WriteContentFor(asset);

            return asset;
        }

        /// <summary>
        /// A blank or whitespace query returns null, and any existing query asset is neither
        /// changed nor removed. Otherwise the provider writes the text into the found asset, or
        /// creates a new one at the test level. Both branches use data.Connection, so a non-blank
        /// query needs a connection.
        /// </summary>
        private static ITestAsset CreateOrFindQuery(ITestAssetContainer targetSuite, ITestAssetContainer targetGroup, ITestAssetContainer test, DataComparisonSourceInfo data, string name)
        {
            ITestAsset queryAsset;

            if (!string.IsNullOrWhiteSpace(data.Query))
            {
                if (FindAsset<ITestAsset>(data.QueryId, targetSuite, targetGroup, test, out queryAsset))
                {
                    data.Connection.DataProvider.ApplyQuery(data.Query, queryAsset);
                }
                else
                {
                    queryAsset = data.Connection.DataProvider.CreateQuery(data.Query);
                    queryAsset.Name = name;
                    test.Assets.Add(queryAsset);
                }
            }
            else
            {
                queryAsset = null;
            }

            return queryAsset;
        }

        /// <summary>
        /// Does nothing when there is no loader or no provider; this covers the case where
        /// CreateLoaderAction returned null.
        /// </summary>
        private static void SetLoaderProperties(ITestStepAction loader, DataComparisonInfo comparisonInfo, Guid connectionId, Guid queryId, string resourceKey, IGridDataProvider dataProvider, int timeout)
        {
            if (loader == null || dataProvider == null)
            {
                return;
            }

            dataProvider.ApplyExecuteGridActionProperties(loader, connectionId, queryId, timeout, comparisonInfo.IsDiskBased, resourceKey);
        }

        /// <summary>
        /// Returns null without a provider. An existing action with this id is reused only if it
        /// has the same type id as the provider's grid action. A new loader goes into the first
        /// track with no steps, or into a newly appended track. For a test with no tracks, the left
        /// loader creates track one and the right loader, finding that track filled, creates track
        /// two.
        /// </summary>
        private static ITestStepAction CreateLoaderAction(ITest test, string name, Guid existingId, DataComparisonSourceInfo data, IGridDataProvider provider)
        {
            if (provider == null)
            {
                return null;
            }

            var loader = test.GetAllElements().OfType<ITestStepAction>().FirstOrDefault(x => x.UniqueId == existingId);

            // Double check the type in case the assertions are messed up
            if (loader != null && loader.UniqueTypeId != provider.CreateExecuteGridAction().UniqueTypeId)
            {
                loader = null;
            }

            // Create loader and track if we don't have it
            if (loader == null)
            {
                var track = test.ExecutionTracks.FirstOrDefault(x => x.Steps.Count == 0);

                if (track == null)
                {
                    track = new TestExecutionTrack();
                    test.ExecutionTracks.Add(track);
                }

                loader = provider.CreateExecuteGridAction();
                track.Steps.Add(loader);
            }

            if (data.Action != null)
            {
                // Settings edited in the wizard are copied onto the loader through an XML round
                // trip. The name is set afterwards so the copy cannot overwrite it.
                loader.FromXElement(data.Action.ToXElement());
            }

            loader.Name = name;

            return loader;
        }
    }
}
