/*
 * Computes pass, fail, inconclusive and not-covered counts for target and the part of its
 * hierarchy reached by a set of coverable paths. GetItemsInTree gathers the matched objects with
 * their parent chains, and GetCoveredItems gives statuses from the provider's path lookup to
 * leaves. ApplyCoverage then sums leaf counts upward, caching each node's result in the shared
 * coveredItems dictionary. CalculateTree reads that filled dictionary to build a named tree.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.ExpressionEval;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public static class CoverageCalculator
    {
        /// <summary>
        /// Returns target's aggregate only; a target with no status and no children in the set
        /// comes back as one not-covered object, (0,0,0,1).
        /// </summary>
        public static ICoverageState Calculate(Guid contextId, ICarbonObject target, ICoverageTargetStateProvider targetProvider, IEnumerable<String> coverablePaths, Boolean includePartial)
        {
            var itemsInTree = GetItemsInTree(target, coverablePaths);
            var coveredItems = GetCoveredItems(contextId, targetProvider, itemsInTree, includePartial);
            return ApplyCoverage(target, itemsInTree, coveredItems);
        }

        public static ICoverageStateTree CalculateTree(Guid contextId, ICarbonObject target, ICoverageTargetStateProvider targetProvider, IEnumerable<String> coverablePaths, Boolean includePartial)
        {
            var itemsInTree = GetItemsInTree(target, coverablePaths);
            var coveredItems = GetCoveredItems(contextId, targetProvider, itemsInTree, includePartial);

            // ApplyCoverage caches results for descendants but never for the node it is called on,
            // and BuildTree reads coveredItems[target], which would throw KeyNotFoundException
            // without this store.
            coveredItems[target] = ApplyCoverage(target, itemsInTree, coveredItems);

            return BuildTree(target, itemsInTree, coveredItems);
        }

        /// <summary>
        /// Only leaves, meaning set members with no child in the set, get entries here; inner nodes
        /// are summed later by ApplyCoverage. A leaf with neither its own nor an inherited status
        /// stays absent and later counts as not covered.
        /// </summary>
        private static Dictionary<ICarbonObject, ICoverageState> GetCoveredItems(Guid contextId, ICoverageTargetStateProvider targetProvider, ICollection<ICarbonObject> itemsInTree, Boolean includePartial)
        {
            Dictionary<ICarbonObject, ICoverageState> coveredItems = new Dictionary<ICarbonObject, ICoverageState>();
            Dictionary<String, TestObjectStatus> coverageTargetStates = GetCoverageTargetStates(contextId, targetProvider, includePartial);

            //
            // Get counts for all coveraged (file level) items contained in itemsInTree

            foreach (ICarbonObject coverableObject in itemsInTree.Where(x => x.Any(itemsInTree.Contains)))
            {
                TestObjectStatus status;
                if (coverageTargetStates.TryGetValue(coverableObject.GetObjectPath(), out status))
                {
                    ApplyCoverageStatus(itemsInTree, coverableObject, coveredItems, status, coverageTargetStates);
                }
            }

            //
            // Add leaf nodes

            foreach (ICarbonObject leafItem in itemsInTree.Where(x => !x.Any(itemsInTree.Contains)))
            {
                TestObjectStatus status;
                // ApplyCoverageStatus skips any child whose path has its own status, so these
                // leaves were untouched by the first pass and keep their own status.
                if (coverageTargetStates.TryGetValue(leafItem.GetObjectPath(), out status))
                {
                    coveredItems[leafItem] = new CoverageState(status);
                }
            }

            return coveredItems;
        }

        /// <summary>
        /// Pushes status down to the leaves under coverableObject, stopping at any child that has
        /// its own status. Example: view V Passed, with statement S1 Failed and S2 having no
        /// status, gives S2 Passed; the leaf pass gives S1 Failed, so V sums to one passed and one
        /// failed.
        /// </summary>
        private static void ApplyCoverageStatus(ICollection<ICarbonObject> itemsInTree, ICarbonObject coverableObject, IDictionary<ICarbonObject, ICoverageState> coveredItems, TestObjectStatus status, Dictionary<String, TestObjectStatus> coverageTargetStates)
        {
            List<ICarbonObject> containedCoveredItems = coverableObject.Where(itemsInTree.Contains).ToList();

            //
            // Check for nested items that have coverage, i.e. if coveraged item is a view with a select statement
            // in it, the underlying select statement might have coverage and should not have the count from the
            // the view applied.

            if (containedCoveredItems.Count > 0)
            {
                foreach (ICarbonObject coveredItem in containedCoveredItems)
                {
                    if (!coverageTargetStates.ContainsKey(coveredItem.GetObjectPath()))
                    {
                        ApplyCoverageStatus(itemsInTree, coveredItem, coveredItems, status, coverageTargetStates);
                    }
                }
            }
            else
            {
                coveredItems[coverableObject] = new CoverageState(status);
            }
        }

        /// <summary>
        /// Every set member below target must already be in coveredItems, which ApplyCoverage on
        /// target ensures because it recurses into each uncached child.
        /// </summary>
        private static ICoverageStateTree BuildTree(ICarbonObject target, ICollection<ICarbonObject> itemsInTree, IDictionary<ICarbonObject, ICoverageState> coveredItems)
        {
            CoverageStateTree tree = new CoverageStateTree(target.ObjectName, coveredItems[target]);
            foreach (ICarbonObject child in target.Where(itemsInTree.Contains))
            {
                tree.Add(BuildTree(child, itemsInTree, coveredItems));
            }

            return tree;
        }

        /// <summary>
        /// The set holds each match beneath target plus its parent chain, so filtering children
        /// with itemsInTree.Contains can walk down from target to every match.
        /// </summary>
        private static HashSet<ICarbonObject> GetItemsInTree(ICarbonObject target, IEnumerable<String> coverablePaths)
        {
            HashSet<ICarbonObject> itemsInTree = new HashSet<ICarbonObject>();
            foreach (String testCoverablePath in coverablePaths)
            {
                try
                {
                    foreach (ICarbonObject coverableItem in ObjectPathResolver.FindObjectsByPath(target, testCoverablePath))
                    {
                        // Matches outside target's subtree are ignored.
                        if (target.IsAncestorOf(coverableItem))
                        {
                            // The walk continues to the root, past target, so target's own
                            // ancestors join the set too.
                            for (ICarbonObject item = coverableItem; item != null; item = item.Parent)
                            {
                                //
                                // Only process parent nodes of coverable items when item is not in
                                // the excepted set. Assumes parent chain represented below exists 
                                // in the set.

                                if (!itemsInTree.Add(item))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                catch (PathParseException)
                {
                    //
                    // already been validated at this point anyway
                }
            }

            return itemsInTree;
        }

        private static Dictionary<String, TestObjectStatus> GetCoverageTargetStates(Guid contextId, ICoverageTargetStateProvider targetProvider, Boolean includePartial)
        {
            Dictionary<String, TestObjectStatus> coverageStates = new Dictionary<String, TestObjectStatus>();
            foreach (ICoverageTargetState coverageState in targetProvider.GetCoverageTargetStates(contextId, includePartial))
            {
                // A later state for the same path overwrites an earlier one.
                coverageStates[coverageState.Path] = coverageState.Status;
            }

            return coverageStates;
        }

        /// <summary>
        /// Post-order sum with caching. A cached result is returned as is, and a node with no
        /// children in the set counts as one not-covered object. Otherwise each child is computed
        /// and cached, then all children are combined.
        /// </summary>
        private static ICoverageState ApplyCoverage(ICarbonObject current, ICollection<ICarbonObject> itemsInTree, IDictionary<ICarbonObject, ICoverageState> coveredItems)
        {
            ICoverageState result;
            if (coveredItems.TryGetValue(current, out result))
            {
                return result;
            }

            List<ICarbonObject> objectsInSet = current.Where(itemsInTree.Contains).ToList();
            if (!objectsInSet.Any())
            {
                return new CoverageState(0, 0, 0, 1);
            }

            foreach (ICarbonObject child in objectsInSet)
            {
                if (!coveredItems.ContainsKey(child))
                {
                    coveredItems[child] = ApplyCoverage(child, itemsInTree, coveredItems);
                }
            }

            // Example: children (1,0,0,0) and (0,1,0,1) combine to (1,1,0,1), with ObjectCount 3.
            return CoverageState.Combine(objectsInSet.Select(x => coveredItems[x]));
        }
    }
}
