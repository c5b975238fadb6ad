/*
 * Offers a quick fix that moves an asset down to the most specific level that uses it, when all
 * its usages fall under one test or one test group. Usages are first grouped by test id; only when
 * they span more than one test are they grouped by test group id. A single target that differs
 * from the asset's current container becomes a quick fix added to the asset, and the move runs
 * only when that fix is applied.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;

namespace App.Validation
{
    static class AssetQuickFixBuilder
    {
        public static void GenerateQuickFixForAssetRefactoring(IList<IAssetUsage> usageList,
                                                               IDictionary<Guid, ITestAssetCollection> assetCollectionsByUniqueId,
                                                               ITestAsset asset)
        {
            if (usageList == null)
            {
                throw new ArgumentNullException("usageList");
            }
            if (assetCollectionsByUniqueId == null)
            {
                throw new ArgumentNullException("assetCollectionsByUniqueId");
            }
            // An asset with no owning collection or container has no current level to compare
            // against, so no fix is offered.
            if (asset?.OwningCollection?.OwningContainer == null)
            {
                return;
            }

            // Usages with an empty element id are skipped, and the set removes duplicates, so
            // three usages inside one test count as one id.
            var testIds = new HashSet<Guid>(usageList.Where(usage => usage.ElementUniqueId != Guid.Empty)
                                                     .Select(usage => usage.TestUniqueId));

            // A true result means exactly one test uses the asset, so the group step is skipped;
            // e.g. usages in tests A and B of group G fall through and give the group set {G}.
            if (CheckAssetQuickFix(assetCollectionsByUniqueId, asset, testIds))
            {
                return;
            }
            
            var testGroupIds = new HashSet<Guid>(usageList.Where(usage => usage.ElementUniqueId != Guid.Empty)
                                                          .Select(usage => usage.TestGroupUniqueId));

            CheckAssetQuickFix(assetCollectionsByUniqueId, asset, testGroupIds);
        }

        private static bool CheckAssetQuickFix(IDictionary<Guid, ITestAssetCollection> assetCollectionsByUniqueId, ITestAsset asset, ICollection<Guid> targetIds)
        {
            // Two or more ids mean no single owner, and zero ids mean no usages; both return false
            // so the caller can try the next level.
            if (targetIds.Count == 1)
            {
                var assetUsageId = targetIds.First();
                // The asset already lives at that level, or the id is empty, so there is nothing
                // to move; true still stops the caller from trying the group level.
                if (assetUsageId == asset.OwningCollection.OwningContainer.UniqueId || assetUsageId == Guid.Empty) 
                {
                    return true;
                }
                CreateAssetQuickFix(assetCollectionsByUniqueId, asset, assetUsageId);
                return true;
            }
            return false;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round tripping not required.")]
        static void CreateAssetQuickFix(IDictionary<Guid, ITestAssetCollection> assetCollectionsByUniqueId, ITestAsset asset, Guid targetObjectUniqueId)
        {
            ITestAssetCollection targetCollection;
            // A target with no known collection, or a collection without a container, ends here
            // silently, so no fix is added.
            if (!assetCollectionsByUniqueId.TryGetValue(targetObjectUniqueId, out targetCollection))
            {
                return;
            }
            var owningContainer = targetCollection.OwningContainer;
            if (owningContainer == null)
            {
                return;
            }

            var descriptivePath = owningContainer.GetDescriptivePath();

            var description = string.Format(CultureInfo.CurrentCulture,
                                            Strings.TestSuite_CreateAssetQuickFix_Asset_is_only_used_by__1____0__,
                                            descriptivePath,
                                            owningContainer.ComponentTypeName.ToLowerInvariant());

            var elementDescription = string.Format(CultureInfo.CurrentCulture,
                                                   Strings.TestSuite_CreateAssetQuickFix_Move_asset_definition_to__1____0__,
                                                   descriptivePath,
                                                   owningContainer.ComponentTypeName.ToLowerInvariant());

            // The lambda captures the asset and target collection, so MoveTo runs only when the
            // user applies the fix, not while it is being built.
            asset.QuickFixes.Add(new QuickFix(Strings.AssetQuickFixProvider_CreateAssetQuickFix_Move_asset_to_most_specific_level,
                                              description,
                                              elementDescription,
                                              () => asset.MoveTo(targetCollection)));
        }
    }
}
