/*
 * Places a test step action within the test, group and suite hierarchy and finds the assets it can
 * reach. An action owned by a test takes its group from that test. Otherwise it uses its own
 * group, and the suite always comes from whichever group was chosen. Asset listing and collection
 * choice move from test to group to suite.
 */
using System;
using System.Collections.Generic;
using App.Validation;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    public static class TestStepActionExtensions
    {
        public static ITestGroup EffectiveOwningGroup(this ITestStepAction action)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            // The owning test's group takes precedence. The action's own OwningGroup is used only
            // when there is no test, and the result may be null.
            return action.OwningTest == null ? action.OwningGroup : action.OwningTest.OwningGroup;
        }

        public static ITestSuite EffectiveOwningSuite(this ITestStepAction action)
        {
            var owningGroup = EffectiveOwningGroup(action);
            // Returns null instead of throwing when no effective group exists.
            return owningGroup == null ? null : owningGroup.OwningSuite;
        }

        public static ITestAsset GetAsset(this ITestStepAction action, Guid assetUniqueId)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            if (action.OwningTest != null)
            {
                return TestExtensions.FindAsset(action.OwningTest, assetUniqueId);
            }

            // With no test, the lookup goes to the action's own group, or yields null if there is
            // none.
            return action.OwningGroup == null ? null : action.OwningGroup.GetAsset(assetUniqueId);
        }

        public static IEnumerable<ITestAsset> GetAvailableAssets(this ITestStepAction action)
        {

            // Because this is an iterator, this exception is raised on first enumeration, not at
            // the call.
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            if (action.OwningTest != null)
            {
                foreach (ITestAsset asset in action.OwningTest.Assets)
                {
                    yield return asset;
                }
            }

            // The sequence goes test, then group, then suite, with no removal of duplicates.
            var owningGroup = action.EffectiveOwningGroup();
            if (owningGroup != null)
            {
                foreach (var asset in owningGroup.Assets)
                {
                    yield return asset;
                }
            }

            var owningSuite = action.EffectiveOwningSuite();
            if (owningSuite != null)
            {
                foreach (var asset in owningSuite.Assets)
                {
                    yield return asset;
                }
            }
        }

        public static ITestAssetCollection GetMostSpecificAssetCollection(this ITestStepAction action)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            // The innermost existing collection wins even if it is empty. Outer levels are never
            // merged in.
            if (action.OwningTest != null)
            {
                return action.OwningTest.Assets;
            }

            var owningGroup = action.EffectiveOwningGroup();
            if (owningGroup != null)
            {
                return owningGroup.Assets;
            }

            var owningSuite = action.EffectiveOwningSuite();
            return owningSuite == null ? null : owningSuite.Assets;
        }

    }
}
