using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using App.Validation;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// Contains extension methods for the <see cref="ITestAssertion"/>.
	/// </summary>
	public static class AssertionExtensions
    {
		/// <summary>
		/// Gets the owning group through the test that owns the assertion.
		/// </summary>
		/// <param name="assertion">The assertion.</param>
		/// <returns>An <see cref="ITestGroup"/> which owns the assertion through its test; otherwise <c>null</c>.</returns>
		[SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification = "Would cause confusion with methods on sibling-level classes.")]
		public static ITestGroup EffectiveOwningGroup(this ITestAssertion assertion)
		{
			#region Parameter Validation
			// The null check runs at call time because this method is not an iterator.
			if (assertion == null)
			{
				throw new ArgumentNullException("assertion");
			} 
			#endregion
			// A missing test makes the group unreachable, since the group is only found through
			// the test.
			return assertion.OwningTest != null ? assertion.OwningTest.OwningGroup : null;
		}

		/// <summary>
		/// Gets the owning suite through the effective owning group of the assertion.
		/// </summary>
		/// <param name="assertion">The assertion.</param>
		/// <returns>An <see cref="ITestSuite"/> which owns the assertion through its effective owning group; otherwise <c>null</c>.
		/// </returns>
		public static ITestSuite EffectiveOwningSuite(this ITestAssertion assertion)
		{
			#region Parameter Validation
			if (assertion == null)
			{
				throw new ArgumentNullException("assertion");
			} 
			#endregion
			// Both the group and the suite are reached through the test, so an assertion with no
			// test yields null here as well.
			ITestGroup owningGroup = assertion.EffectiveOwningGroup();
			return owningGroup != null ? owningGroup.OwningSuite : null;
		}

		/// <summary>
		/// Searches the assets available to the owning test of the assertion for the asset
		/// identified by the <paramref name="assetUniqueId"/>.
		/// </summary>
		/// <param name="assertion">The assertion.</param>
		/// <param name="assetUniqueId">The identifier of the asset that should be returned.</param>
		/// <returns>The <see cref="ITestAsset"/> with the <paramref name="assetUniqueId"/> if found; 
		/// otherwise <c>null</c>.</returns>
		[SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification = "Would cause confusion with methods on sibling-level classes.")]
		public static ITestAsset GetAsset(this ITestAssertion assertion, Guid assetUniqueId)
		{
			#region Parameter Validation
			if (assertion == null)
			{
				throw new ArgumentNullException("assertion");
			} 
			#endregion
			// Lookup is delegated to the test, so an assertion with no test always yields null,
			// even if a group or suite would hold the asset.
			return assertion.OwningTest != null ? TestExtensions.FindAsset(assertion.OwningTest, assetUniqueId) : null;
		}
		
		/// <summary>
		/// Gets all of the available assets in all asset collections exposed to this assertion. The order
		/// of returned assets is as follows:
		///   1. in asset collection owned by the test
		///   2. in asset collection owned by the parent test group
		///   3. in asset collection owned by the parent test suite.
		/// </summary>
		/// <param name="assertion">The assertion.</param>
		/// <returns>A <see cref="IEnumerable{T}"/> where <c>T</c> is <see cref="ITestAsset"/> which
		/// exposes all available assets at the time of the call.</returns>
		public static IEnumerable<ITestAsset> GetAvailableAssets(this ITestAssertion assertion)
		{
			#region Parameter Validation
			// This method is an iterator, so this exception is deferred until the first MoveNext,
			// not raised at the call.
			if (assertion == null)
			{
				throw new ArgumentNullException("assertion");
			} 
			#endregion
			// Each level is enumerated lazily, so changes to a collection made before it is
			// reached show up in the results.
			if (assertion.OwningTest != null)
			{
				foreach (ITestAsset asset in assertion.OwningTest.Assets)
				{
					yield return asset;
				}
			}

			// Assets with the same identifier at several levels are all yielded, test level first,
			// with no de-duplication.
			ITestGroup group = assertion.EffectiveOwningGroup();
			if (group != null)
			{
				foreach (ITestAsset asset in group.Assets)
				{
					yield return asset;
				}
			}

			ITestSuite suite = assertion.EffectiveOwningSuite();
			if (suite != null)
			{
				foreach (ITestAsset asset in suite.Assets)
				{
					yield return asset;
				}
			}
		}

		/// <summary>
		/// Gets the most specific asset collection that exposes the assets directly available
		/// to the provided <paramref name="assertion"/>. The collection is resolved as follows:
		///  1. <see cref="ITestAssertion.OwningTest"/> if not <c>null</c>.
		///  2. <see cref="ITestGroup"/> that owns the assertion GRANDparent group if <see cref="ITestAssertion.OwningTest"/>
		///     is <c>null</c> and the effective group is not <c>null</c>.
		///  3. <see cref="ITestSuite"/> that owns the assertion great-grandparent suite if both the test and parent group are <c>null</c>
		///     and a suite is found by following the owning test then owning group then owning suite references.
		/// </summary>
		/// <param name="assertion">The assertion.</param>
		/// <returns>An <see cref="ITestAssetCollection"/> if found; otherwise <c>null</c>.</returns>
		public static ITestAssetCollection GetMostSpecificAssetCollection(this ITestAssertion assertion)
		{
			#region Parameter Validation
			if (assertion == null)
			{
				throw new ArgumentNullException("assertion");
			} 
			#endregion

			if (assertion.OwningTest != null)
			{
				return assertion.OwningTest.Assets;
			}

			// The group and suite are only reachable through the test, so when the test is null
			// these lookups also return null and the method returns null.
			ITestGroup owningGroup = assertion.EffectiveOwningGroup();
			if (owningGroup != null)
			{
				return owningGroup.Assets;
			}

			ITestSuite owningSuite = assertion.EffectiveOwningSuite();
			return owningSuite != null ? owningSuite.Assets : null;
		}
	}
}
