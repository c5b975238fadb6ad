/*
 * Extension methods that walk a test group and the tests it holds. FindTestObject searches the
 * group, its assets, its four step lists and then each test by unique id, while AddAllElements
 * flattens steps and test elements into a caller-supplied collection. GetAsset looks in the
 * group's own assets before falling back to the owning suite's. GetAllAssetCollections,
 * GetAllAssets and GetAllAnnotationTargets lazily yield the group's own items, then each test's.
 */
namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using App.Validation;

    using Contracts.Core;

    using GarbeNix.Common.Helper;

    public static class TestGroupExtensions
    {
        /// <summary>
        /// Returns the first match in this order: the group itself, its assets, its
        /// group-initialization, test-initialization, test-teardown and group-teardown steps, then
        /// each test; null if nothing matches.
        /// </summary>
        public static ITestObject FindTestObject(this ITestGroup group, Guid uniqueId)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            if (group.UniqueId == uniqueId)
            {
                return group;
            }

            var asset = group.Assets.FirstOrDefault(asset1 => asset1.UniqueId == uniqueId);
            if (asset != null)
            {
                return asset;
            }

            // The ?? chain stops at the first step list with a match, so later lists are not
            // searched.
            var foundStepAction = group.GroupInitializationSteps.FirstOrDefault(x => x.UniqueId == uniqueId) ??
                                  group.TestInitializationSteps.FirstOrDefault(x => x.UniqueId == uniqueId) ??
                                  group.TestTeardownSteps.FirstOrDefault(x => x.UniqueId == uniqueId) ??
                                  group.GroupTeardownSteps.FirstOrDefault(x => x.UniqueId == uniqueId);
            ITestObject foundObject = foundStepAction;

            // Select is lazy, so FirstOrDefault stops descending into tests once one of them
            // returns a non-null object.
            return foundObject ??
                   group.Tests.Select(test => test.FindTestObject(uniqueId))
                        .FirstOrDefault(foundTestObject => foundTestObject != null);
        }

        public static void AddAllElements(this ITestGroup group, ICollection<ITestElement> elements)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            if (elements == null)
            {
                throw new ArgumentNullException("elements");
            }

            // Test-initialization and test-teardown steps are appended once for the group, not
            // once per test, around all tests' own elements.
            group.GroupInitializationSteps.Each(elements.Add);
            group.TestInitializationSteps.Each(elements.Add);
            group.Tests.Each(x => x.AddAllElements(elements));
            group.TestTeardownSteps.Each(elements.Add);
            group.GroupTeardownSteps.Each(elements.Add);
        }

        public static ITestAsset GetAsset(this ITestGroup group, Guid assetUniqueId)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            ITestAsset testAsset = group.Assets.Get(assetUniqueId);
            if (testAsset != null)
            {
                return testAsset;
            }

            // When the group's own assets lack the id and there is no owning suite, the result is
            // null.
            if (group.OwningSuite == null)
            {
                return null;
            }

            return group.OwningSuite.Assets.Get(assetUniqueId);
        }

        public static IEnumerable<ITestAssetCollection> GetAllAssetCollections(this ITestGroup group)
        {
            // Because this method is an iterator, the null check runs only when enumeration
            // starts, not at the call.
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            yield return group.Assets;
            foreach (var test in group.Tests)
            {
                yield return test.Assets;
            }
        }

        public static IEnumerable<ITestAsset> GetAllAssets(this ITestGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            // The null check here throws at the call, but the flattening itself stays deferred.
            // Suite assets are not included.
            return GetAllAssetCollections(group).SelectMany(c => c);
        }

        public static IEnumerable<IAnnotationTarget> GetAllAnnotationTargets(this ITestGroup group)
        {
            // As an iterator, this check also waits for enumeration.
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            yield return group;

            foreach (var test in group.Tests)
            {
                yield return test;
            }
        }
    }
}
