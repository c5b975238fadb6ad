namespace GarbeNix.LegiTest.Core.Refactoring
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Windows.Controls;
    using App.Validation;
    using Assets;
    using GarbeNix.Common.Helper;
    using Contracts.Core;
    using Helper;
    using Options;
    using Properties;
    using Schema;
    using UI.Dialog;
    using UI.VisualStudioExtensibility.Helper;

    /// <summary>
    /// A class to handle importing LegiTest objects.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Is complex, moderate maintainability ok.")]
    public static class ImportHandler
    {
        /// <summary>
        /// Imports groups and tests from another test suite that has been loaded.
        /// </summary>
        /// <param name="testObject">The target object that is receiving the import. Must be of type <see cref="TestObjectType.TestSuite"/
        /// /> or <see cref="TestObjectType.TestGroup"/>.</param>
        /// <param name="dialogProvider">The dialog provider used to send user notifications.</param>
        public static void ImportTo(ITestObject testObject, IExtendedDialogProvider dialogProvider)
        {
            ImportTo(testObject, dialogProvider, GetImportableItems, LoadImportableSuite);
        }

        /// <summary>
        /// Imports groups and tests from another test suite that has been loaded.
        /// </summary>
        /// <param name="testObject">The target object that is receiving the import. Must be of type <see cref="TestObjectType.TestSuite"/
        /// /> or <see cref="TestObjectType.TestGroup"/></param>
        /// <param name="dialogProvider">The dialog provider used to send user notifications.</param>
        /// <param name="getImportableItems">A method that gets the items to import.</param>
        /// <param name="loadImportableSuite">A method that loads the suite to import.</param>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Required for testability.")]
        public static void ImportTo(
            ITestObject testObject,
            IExtendedDialogProvider dialogProvider,
            Func<TestObjectType, string, TreeItem, IList<ITestAssetContainer>> getImportableItems,
            Func<IExtendedDialogProvider, string, ITestSuite> loadImportableSuite)
        {
            if (testObject == null)
            {
                throw new ArgumentNullException("testObject");
            }

            if (dialogProvider == null)
            {
                throw new ArgumentNullException("dialogProvider");
            }

            if (getImportableItems == null)
            {
                throw new ArgumentNullException("getImportableItems");
            }

            if (loadImportableSuite == null)
            {
                throw new ArgumentNullException("loadImportableSuite");
            }

            var target = new TestObjectAdapter(testObject);
            if (!target.IsValid)
            {
                dialogProvider.ShowError(
                    Strings.ImportHandler_ImportTo_Could_not_find_target_for_import,
                    Strings.ImportHandler_ImportTo_Could_not_find_the_target_to_import_to__Please_right_click_on_a_test_suite_or_group_to_import_groups___tests_);
                return;
            }

            string file;
            if (!dialogProvider.GetOpenFileName(
                out file,
                Strings.ImportHandler_ImportTo_legiTest,
                Strings.ImportHandler_ImportTo_LegiTest_Suites____legitest____legitest,
                Strings.ImportHandler_ImportTo_Choose_the_source_to_import_from, null))
            {
                return;
            }

            ITestSuite importableSuite = loadImportableSuite(dialogProvider, file);
            // A null suite means loading failed and the error was already shown, or the caller
            // declined; the import ends quietly.
            if (importableSuite == null)
            {
                return;
            }

            // Revalidation is switched off because the steps below rewrite identifiers and owners
            // one piece at a time, and the suite passes through invalid states in between.
            importableSuite.DisableRevalidation = true;

            var importableSuiteItem = new TreeItem(importableSuite);
            // Only nodes of the same kind as the target can be ticked, so a suite target offers
            // groups and a group target offers tests. Selection propagates only from those nodes.
            importableSuiteItem.Flatten(x => x.Children).Each(x => x.PropagateSelectionToChildren = x.IsSelectable = ((ITestObject)x.Item).TestObjectType == target.ObjectType);

            // Null means the user cancelled the picker; nothing has been changed yet, so returning
            // is enough.
            IList<ITestAssetContainer> importableItems = getImportableItems(target.ObjectType, file, importableSuiteItem);
            if (importableItems == null)
            {
                return;
            }

            Import(importableSuite, importableItems, target);
        }

        private static void Import(ITestSuite importableSuite, IList<ITestAssetContainer> importableItems, TestObjectAdapter target)
        {
            // Assets are copied and remapped first because the mapping it returns drives every
            // identifier change below; running the renames before it would leave asset usages
            // pointing at stale ids.
            IDictionary<Guid, Guid> uniqueIdMapping = CopyAndRemapAssets(importableSuite, importableItems, target);

            // The same mapping is applied to the suite, its groups, tests and execution tracks so
            // any object that already has an entry gets its new id together with the assets.
            importableSuite.ChangeUniqueId(uniqueIdMapping);
            importableSuite.TestGroups.Each(x => x.ChangeUniqueId(uniqueIdMapping));
            importableSuite.TestGroups.SelectMany(x => x.Tests).Each(x => x.ChangeUniqueId(uniqueIdMapping));
            importableSuite.TestGroups.SelectMany(x => x.Tests).SelectMany(x => x.ExecutionTracks).Each(x => x.ChangeUniqueId(uniqueIdMapping));
            // The selected groups and tests are identified by their ids before the element loop;
            // those ids decide which elements and annotations belong to the import.
            var importableSuiteIds = new HashSet<Guid>(importableItems.Select(x => x.UniqueId));
            // Only annotation types used on selected objects are collected, so types that the
            // import never uses are not added to the target suite.
            var importableAnnotationTypes = new HashSet<IAnnotationType>(
                importableSuite.GetAllAnnotationTargets().Where(x => importableSuiteIds.Contains(x.UniqueId))
                    .SelectMany(x => x.Annotations)
                    .Select(x => x.AnnotationType));
            // An element is renamed when either its owner or its owning group was selected, which
            // covers both a selected test and every test inside a selected group.
            importableSuite.GetAllElements().Each(x =>
            {
                ITestObject owner = x.EffectiveOwner();
                ITestGroup group = x.EffectiveOwningGroup();
                if ((owner != null && importableSuiteIds.Contains(owner.UniqueId)) ||
                    (group != null && importableSuiteIds.Contains(group.UniqueId)))
                {
                    x.ChangeUniqueId(uniqueIdMapping);
                }
            });

            // Parameters are remapped after element ids change so mappings can be translated
            // through the same mapping dictionary.
            RemapParameters(importableSuite, importableItems, target, uniqueIdMapping);
            AddUsedAnnotations(target, importableAnnotationTypes);

            // Items are attached to the target last, after every id and reference has been
            // rewritten.
            target.AddItems(importableItems);
        }

        private static void RemapParameters(ITestSuite importableSuite, IEnumerable<ITestAssetContainer> importableItems, TestObjectAdapter target, IDictionary<Guid, Guid> uniqueIdMapping)
        {
            // Get all element ids for all remapped items *and* all mapped elements.  Remapped elements will have ids
            // that are different from mapped elements, so there needs to be a combined list
            var remappedItemIds = new HashSet<Guid>(
                uniqueIdMapping.Keys.Concat(
                    importableItems
                        .SelectMany(x => x.Assets)
                        .Select(x => x.UniqueId)));

            ITestSuiteParameterSet targetParameters = target.Suite.Parameters;
            // Parameters are merged before the mappings so that each mapping brought over has a
            // parameter to refer to.
            targetParameters.MergeParameters(importableSuite.Parameters.Parameters, false);

            // Only grab mappings for mapped elements that were brought over in the import
            targetParameters.MergeMappings(
                importableSuite.Parameters.Mappings.Where(x => remappedItemIds.Contains(x.TargetElementId)),
                false);

            // Update mappings found in the mapping table to point to the new ID if they were composited where appropriate based
            // on the migration that occurred
            foreach (ITestSuiteParameterMapping mapping in targetParameters.Mappings)
            {
                Guid newElementId;
                // Mappings with no entry in the dictionary keep their id; this also covers
                // mappings that already belonged to the target suite.
                if (uniqueIdMapping.TryGetValue(mapping.TargetElementId, out newElementId))
                {
                    mapping.TargetElementId = newElementId;
                }
            }
        }

        private static void AddUsedAnnotations(TestObjectAdapter target, IEnumerable<IAnnotationType> usedAnnotationTypes)
        {
            foreach (IAnnotationType t in usedAnnotationTypes)
            {
                IAnnotationType currentType = t;
                // Annotation types are matched by name only; a type whose name already exists in
                // the target is reused, and its description is not overwritten.
                if (target.Suite.AnnotationTypes.None(x => x.AnnotationTypeName == currentType.AnnotationTypeName))
                {
                    target.Suite.AnnotationTypes.Add(new Schema.AnnotationType
                    {
                        AnnotationTypeName = currentType.AnnotationTypeName,
                        AnnotationDescription = currentType.AnnotationDescription
                    });
                }
            }
        }

        private static IDictionary<Guid, Guid> CopyAndRemapAssets(ITestSuite importableSuite, IList<ITestAssetContainer> importableItems, TestObjectAdapter target)
        {
            // Required external assets and existing target assets are gathered before migration,
            // while the source ownership is still intact.
            IEnumerable<ITestAsset> requiredAssets = GetRequiredAssetsExternalToImportScope(importableSuite, importableItems);
            List<ITestAsset> existingAssets = GetExistingExternalOwnerAssetsForTarget(target);

            // Assets inside the selected groups and tests are migrated before external ones are
            // copied, so the external copy step can add its ids to the same mapping.
            Dictionary<Guid, Guid> uniqueIdMapping = MigrateAssetsWithinSelectedScope(importableItems, target);

            CopyRequiredAssetsExternalToSelectedScope(target, requiredAssets, existingAssets, uniqueIdMapping);

            // Usages are rewritten only after both migration and copying, so every asset id that
            // changed is already in the mapping.
            RemapAssetUsages(importableItems, uniqueIdMapping);

            return uniqueIdMapping;
        }

        /// <summary>
        /// Migrates assets within the selected scope (group or suite - indirect parent of element being imported)
        /// to the target folder.
        /// </summary>
        /// <param name="importableItems">Items requested for import.</param>
        /// <param name="target">Target location for import.</param>
        /// <returns>Idenfifier mapping of migrated assets.</returns>
        private static Dictionary<Guid, Guid> MigrateAssetsWithinSelectedScope(IList<ITestAssetContainer> importableItems, TestObjectAdapter target)
        {
            var uniqueIdMapping = new Dictionary<Guid, Guid>();
            IEnumerable<ITestGroup> importableGroups = importableItems.OfType<ITestGroup>();
            // For a group, every asset collection beneath it is moved; for a test, only its own
            // assets are moved.
            importableGroups.Each(x => x.GetAllAssetCollections().Each(y => y.MigrateTo(target.Container.Assets.AssetPath, uniqueIdMapping)));
            importableItems.OfType<ITest>().Each(x => x.Assets.MigrateTo(target.Container.Assets.AssetPath, uniqueIdMapping));
            return uniqueIdMapping;
        }

        /// <summary>
        /// When an asset is migrated, any usages that get resolved as a part of the migration need to be remapped
        /// using the identifier mapping.
        /// </summary>
        /// <param name="importableItems">Items to import.</param>
        /// <param name="uniqueIdMapping">Identifier mapping.</param>
        private static void RemapAssetUsages(IEnumerable<ITestAssetContainer> importableItems, IReadOnlyDictionary<Guid, Guid> uniqueIdMapping)
        {
            // Walk the imported items tree and remap all asset ids in option usages.
            foreach (ITestElement element in importableItems.SelectMany(x => x.GetAllElements()).ToList())
            {
                foreach (TestAssetPickerOption option in element.CreationParameters.OfType<TestAssetPickerOption>())
                {
                    Guid newAssetId;
                    if (uniqueIdMapping.TryGetValue(option.Value, out newAssetId))
                    {
                        // Both values are set together so the option does not show as edited with
                        // its old asset id still pending.
                        option.Value = option.DirtyValue = newAssetId;
                    }
                }
            }
        }

        /// <summary>
        /// Copies required assets external to import scope and asssigns associated ids in the unique id mapping table.
        /// </summary>
        /// <param name="target">Import target.</param>
        /// <param name="requiredAssets">Required assets.</param>
        /// <param name="existingAssets">Existing assets.</param>
        /// <param name="uniqueIdMapping">Unique Id mapping.</param>
        private static void CopyRequiredAssetsExternalToSelectedScope(
            TestObjectAdapter target,
            IEnumerable<ITestAsset> requiredAssets,
            List<ITestAsset> existingAssets,
            IDictionary<Guid, Guid> uniqueIdMapping)
        {
            foreach (ITestAsset requiredAsset in requiredAssets)
            {
                // An existing asset is reused when its name matches case-insensitively and its
                // type id matches. A same-named asset of another type is still copied.
                ITestAsset existingAsset =
                    existingAssets.FirstOrDefault(
                        x =>
                        string.Equals(x.Name, requiredAsset.Name, StringComparison.OrdinalIgnoreCase) &&
                        x.UniqueTypeId == requiredAsset.UniqueTypeId);

                if (existingAsset != null)
                {
                    // Add throws if this id is already a key, for example when migration already
                    // mapped it. The required set has unique ids, so duplicates can only come from
                    // the earlier step.
                    uniqueIdMapping.Add(requiredAsset.UniqueId, existingAsset.UniqueId);
                }
                else
                {
                    // When no match is found, the asset is copied into the target container and
                    // the copy records its own entry in the mapping.
                    requiredAsset.CopyTo(target.Container.Assets, uniqueIdMapping);
                }
            }
        }

        /// <summary>
        /// Get a list of assets that are already owned by the suite and any containing parent scopes.
        /// </summary>
        /// <param name="targetObject">Target where import will occur.</param>
        /// <returns>List of existing test assets.</returns>
        private static List<ITestAsset> GetExistingExternalOwnerAssetsForTarget(TestObjectAdapter targetObject)
        {
            var existingAssets = new List<ITestAsset>();
            ITestAssetContainer currentScope = targetObject.Container;
            // The walk climbs parents until one is not an asset container, collecting assets from
            // the target and every enclosing scope. Matches found there can therefore be reused.
            while (currentScope != null)
            {
                existingAssets.AddRange(currentScope.Assets);
                currentScope = currentScope.Parent as ITestAssetContainer;
            }

            return existingAssets;
        }

        /// <summary>
        /// Calulates a list of asset which are required by imported elements but not within this import scope.
        /// </summary>
        /// <param name="importableSuite">Suite where the import originated.</param>
        /// <param name="importableItems">Importable suite groups and tests.</param>
        /// <returns>List of required test assets.</returns>
        private static IEnumerable<ITestAsset> GetRequiredAssetsExternalToImportScope(ITestSuite importableSuite, IEnumerable<ITestAssetContainer> importableItems)
        {
            IEnumerable<IAssetUsage> assetUsages = importableSuite.AssetUsages;
            var groupsAndTestReferences = new HashSet<Guid>(importableItems.Select(x => x.UniqueId));

            // Collect the assets owned outside of the selected import groups and tests.
            var externalAssetsDictionary = new Dictionary<Guid, ITestAsset>();
            // An asset with no owning collection or container is skipped. Assets owned by a
            // selected group or test are also excluded, because migration already handles them.
            foreach (ITestAsset externalAsset in importableSuite.GetAllAssets().Where(x => x.OwningCollection?.OwningContainer != null && !groupsAndTestReferences.Contains(x.OwningCollection.OwningContainer.UniqueId)))
            {
                // Placeholder assets are never treated as required, so they are neither copied nor
                // mapped.
                if (!(externalAsset is PlaceholderAsset))
                {
                    externalAssetsDictionary[externalAsset.UniqueId] = externalAsset;
                }
            }

            // Get a list of the required assets which are external to the selected import group or test.
            var requiredAssetsDictionary = new Dictionary<Guid, ITestAsset>();

            foreach (IAssetUsage usage in assetUsages)
            {
                // Only usages from a selected group or test count; a usage whose ids match none of
                // them is skipped.
                if (!groupsAndTestReferences.Contains(usage.TestGroupUniqueId) && !groupsAndTestReferences.Contains(usage.TestUniqueId))
                {
                    continue;
                }

                ITestAsset asset;
                if (externalAssetsDictionary.TryGetValue(usage.AssetUniqueId, out asset))
                {
                    requiredAssetsDictionary[asset.UniqueId] = asset;
                }
            }

            // The result is materialised so callers can enumerate it more than once without
            // reading usages again.
            return requiredAssetsDictionary.Values.ToList();
        }

        private static TestSuite LoadImportableSuite(IExtendedDialogProvider dialogProvider, string file)
        {
            TestSuite importableSuite;
            try
            {
                importableSuite = TestSuiteSerializer.Deserialize(file, false);
            }
            catch (IOException e)
            {
                // Only IO failures become a dialog and a null result; other exceptions from
                // deserializing still propagate.
                dialogProvider.ShowException(e, Strings.ImportHandler_ImportTo_loading_test_suite, true, typeof(ImportHandler).Assembly);
                return null;
            }

            return importableSuite;
        }

        private static IList<ITestAssetContainer> GetImportableItems(TestObjectType expectedType, string file, TreeItem rootItem)
        {
            // Get the item to import
            string message = Strings.ImportHandler_GetImportableItems_Choose_the_items_to_import;
            string messagePostfixPattern = expectedType == TestObjectType.TestGroup ?
                Strings.ImportHandler_GetImportableItems_Choose_the_groups_to_import_from___0__ :
                Strings.ImportHandler_GetImportableItems_Choose_the_tests_to_import_from___0__;
            string messagePostfix = string.Format(CultureInfo.InvariantCulture, messagePostfixPattern, Path.GetFileName(file));

            var itemToImport = new TreeItemSelectorDialog(rootItem.Children, message, messagePostfix, true, false);
            // ShowVsDialog returns a nullable bool, so a cancel or a closed window both count as
            // not confirmed.
            if (WindowHelper.ShowVsDialog(itemToImport) != true)
            {
                return null;
            }

            // Checked items that are not asset containers are dropped.
            return itemToImport.CheckedItems.Select(x => x.Item).OfType<ITestAssetContainer>().ToList();
        }

        /// <summary>
        /// Imports objects from the clipboard to the test suite.
        /// </summary>
        /// <param name="clipboardData">ClipboardData to paste.</param>
        /// <param name="targetControl">Control where the objects should be pasted.</param>
        /// <param name="targetSuite">Target test suite.</param>
        /// <param name="dialogProvider">The dialog provider used to send user notifications.</param>
        public static void ImportFromClipboard(ClipboardData clipboardData, ItemsControl targetControl, ITestSuite targetSuite, IDialogProvider dialogProvider)
        {
            if (clipboardData == null)
            {
                throw new ArgumentNullException("clipboardData");
            }

            if (targetControl == null)
            {
                throw new ArgumentNullException("targetControl");
            }

            if (targetSuite == null)
            {
                throw new ArgumentNullException("targetSuite");
            }

            if (dialogProvider == null)
            {
                throw new ArgumentNullException("dialogProvider");
            }

            // If we're copying and pasting in the same suite, we want to copy *all* elements, changing their identifiers.
            bool remapNeeded = clipboardData.OriginatingSuiteId == targetSuite.UniqueId && clipboardData.IsForCopy;

            // Parameters are copied (over to pasting into targetSuite) for "Copying And Pasting To *Different* Suite" and "Cut and Paste to *Any* Suite"
            // No need to copy parameters when we are "Copying And Pasting To *Same* Suite"
            bool needToCopyParameters = clipboardData.OriginatingSuiteId != targetSuite.UniqueId || clipboardData.IsForCopy;

            // No need to remap ids if we're just moving things around.  If we're copying something, we need to import it as if it's new (i.e., remap the ids)
            IDictionary<Guid, Guid> mappings = new Dictionary<Guid, Guid>();

            // Only one kind is pasted, in priority order actions, assertions, assets. If the
            // clipboard held several kinds, the later kinds are ignored.
            if (clipboardData.Actions.Any())
            {
                Import(clipboardData.Actions, targetControl, remapNeeded, mappings, dialogProvider);
            }
            else if (clipboardData.Assertions.Any())
            {
                Import(clipboardData.Assertions, targetControl, remapNeeded, mappings, dialogProvider);
            }
            else if (clipboardData.Assets.Any())
            {
                var assetPaths = new Dictionary<Guid, string>();

                foreach (ITestAsset asset in clipboardData.Assets)
                {
                    // Source file names are taken from the clipboard's asset path before Import
                    // runs, because renaming during import can change the name the file would
                    // resolve to.
                    assetPaths[asset.UniqueId] = targetSuite.Assets.GetAssetFileName(asset, clipboardData.AssetPath);
                }

                Import(clipboardData.Assets, targetControl, remapNeeded, mappings, dialogProvider);
                // Files are moved or copied after import, so the destination name reflects any
                // unique name given on paste.
                CopyAssetsToNewLocations(clipboardData, targetSuite, mappings, assetPaths);
            }

            if (!needToCopyParameters)
            {
                return;
            }

            // Copy all parameters and mappings where it's appropriate.  Only the element ids and parameter mappings
            // that were imported need to be brought over.  Copy all parameters over (i.e., the paste scenario)
            ImportParameters(clipboardData, targetSuite, mappings);
        }

        /// <summary>
        /// Copies assets to new locations based on clipboard data.
        /// </summary>
        /// <param name="clipboardData">Clipboard data.</param>
        /// <param name="targetSuite">Target test suite.</param>
        /// <param name="mappings">New mappings.</param>
        /// <param name="assetFileNames">Dictionary of asset identifiers and their file paths.</param>
        private static void CopyAssetsToNewLocations(ClipboardData clipboardData, ITestAssetContainer targetSuite, IDictionary<Guid, Guid> mappings, IReadOnlyDictionary<Guid, string> assetFileNames)
        {
            foreach (ITestAsset asset in clipboardData.Assets)
            {
                var assetPath = targetSuite.Assets.GetAssetFileName(asset);
                // A match is looked up by value because the mapping runs from old id to new id and
                // the asset already carries its new id. When nothing matches, the default pair has
                // an empty value, which fails the check below.
                KeyValuePair<Guid, Guid> mapping = mappings.FirstOrDefault(x => x.Value == asset.UniqueId);

                string originalPath;
                // The file operation is skipped when source and destination resolve to the same
                // path, ignoring case, and when the source file is gone. Copy and Move both throw
                // if the destination already exists.
                if (mapping.Value == asset.UniqueId && assetFileNames.TryGetValue(mapping.Key, out originalPath) && !string.Equals(originalPath, assetPath, StringComparison.OrdinalIgnoreCase) && File.Exists(originalPath))
                {
                    if (clipboardData.IsForCopy)
                    {
                        File.Copy(originalPath, assetPath);
                    }
                    else
                    {
                        File.Move(originalPath, assetPath);
                    }
                }
            }
        }

        /// <summary>
        /// Merges imported parameters into the target suite.
        /// </summary>
        /// <param name="clipboardData">Clipboard data.</param>
        /// <param name="targetSuite">Target test suite.</param>
        /// <param name="mappings">Mappings from import.</param>
        private static void ImportParameters(ClipboardData clipboardData, ITestSuite targetSuite, IDictionary<Guid, Guid> mappings)
        {
            // The set ignores case, so parameters whose names differ only in case count as the
            // same parameter.
            var remapParameters = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            // Only import the necessary parameters on the parameter tag
            var newMappings = new List<ITestSuiteParameterMapping>();
            foreach (ITestSuiteParameterMapping mapping in clipboardData.Parameters.Mappings)
            {
                Guid newParameterId;
                // A mapping is kept only for elements that were actually pasted. Because a
                // non-remapped paste records identity entries, moved elements still qualify here.
                if (mappings.TryGetValue(mapping.TargetElementId, out newParameterId))
                {
                    // The clipboard mapping object is changed in place and then merged, so the
                    // clipboard data keeps the new id afterwards.
                    mapping.TargetElementId = newParameterId;
                    remapParameters.Add(mapping.ParameterName);
                    newMappings.Add(mapping);
                }
            }

            // Only parameters referenced by a kept mapping are merged, so pasting does not drag in
            // unrelated parameters.
            targetSuite.Parameters.MergeParameters(clipboardData.Parameters.Parameters.Where(x => remapParameters.Contains(x.Name)), false);
            targetSuite.Parameters.MergeMappings(newMappings, false);
        }

        /// <summary>
        /// Imports items into the target test target element.
        /// </summary>
        /// <typeparam name="T">Type of element to import.</typeparam>
        /// <param name="clipboardData">Clipboard data.</param>
        /// <param name="targetControl">Target control.</param>
        /// <param name="remapNeeded">A value indicating whether or not user needs to be prompted to remap Ids or not.</param>
        /// <param name="mappings">Mappings needed to import element.</param>
        /// <param name="dialogProvider">Dialog provider used to prompt the user.</param>
        private static void Import<T>(IList<T> clipboardData, ItemsControl targetControl, bool remapNeeded, IDictionary<Guid, Guid> mappings, IDialogProvider dialogProvider)
            where T : ITestObject
        {
            ObservableCollection<T> list = targetControl.GetSourceCollection<T>();
            // A null collection means the control does not hold elements of this type; nothing is
            // changed and no mapping is recorded.
            if (list == null)
            {
                dialogProvider.ShowError(
                    Strings.ImportHandler_Import_Invalid_element_type,
                    Strings.ImportHandler_Import_Elements_can_only_be_pasted_into_areas_that_accept_the_same_type_of_element_);
                return;
            }

            if (remapNeeded)
            {
                clipboardData.Each(x => x.ChangeUniqueId(mappings));
            }
            else
            {
                // Identity entries make kept ids visible to the later parameter and asset steps,
                // which only look at the mapping. The indexer overwrites, so duplicate ids cannot
                // throw.
                clipboardData.Each(x => mappings[x.UniqueId] = x.UniqueId);
            }

            // UI is enforcing invariant to multiple elements being copied in that of same type, so all or none of the data inside of a concrete clipboardData instance will be the same type
            clipboardData.Each(x =>
            {
                // A unique name is assigned against the list before adding, so the element does
                // not collide with itself or with items pasted earlier in the same batch.
                x.AssignUniqueName(list);
                list.Add(x);
            });
        }
    }
}
