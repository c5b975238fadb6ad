namespace GarbeNix.LegiTest.Core.Helper
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using GarbeNix.Common.Helper;
	using GarbeNix.LegiTest.Contracts.Core;

	/// <summary>
	/// Extensions for ITestAsset types.
	/// </summary>
	public static class TestAssetExtensions
	{
		/// <summary>
		/// Builds a descriptive string of the complete path for the test asset.
		/// </summary>
		public static string GetDescriptivePath(this ITestAsset asset)
		{
			if (asset == null)
			{
				throw new ArgumentNullException("asset");
			}

			// TestAsset objects themselves have no "parents" to speak about
			// Rather, test suites, groups and tests own collections of assets
			// Fetch the owning object (group or test) from the owned collection (containing the test asset object)
			return GetDescriptivePath(asset.EffectiveOwner()) + " / " + asset.Name;
		}

		/// <summary>
		/// Builds a descriptive string of the complete path for a test object.
		/// </summary>
		public static string GetDescriptivePath(this ITestObject element)
		{
			var result = new List<string>();
			while (element != null)
			{
				result.Add(element.Name);
				// The walk ends only when Parent is null, so a cycle in the parents never
				// terminates.
				element = element.Parent;
			}

			result.Reverse();
			// Aggregate with no seed throws on an empty list, which happens when element is null.
			return result.Aggregate((c1, c2) => c1 + " / " + c2);
		}

		/// <summary>
		/// Returns the essential owner of the TestAsset, one of ITest, ITestGroup, or ITestSuite.
		/// </summary>
		public static ITestObject EffectiveOwner(this ITestAsset asset)
		{
			if (asset == null)
			{
				throw new ArgumentNullException("asset");
			}

			if (asset.OwningCollection == null)
			{
				return null;
			}

			// The owner is the container of the collection that holds the asset, not a parent of
			// the asset itself.
			return asset.OwningCollection.OwningContainer;
		}

		/// <summary>
		/// Return the test owning the given TestAsset, or null if there was none.
		/// </summary>
		public static ITest EffectiveOwningTest(this ITestAsset asset)
		{
			if (asset == null)
			{
				throw new ArgumentNullException("asset");
			}

			var owner = asset.EffectiveOwner();
			// The search starts at the direct owner, so an asset owned directly by a test returns
			// that test.
			while (owner != null)
			{
				var test = owner as ITest;
				if (test != null)
				{
					return test;
				}

				owner = owner.Parent;
			}

			return null;
		}

		/// <summary>
		/// Return the group owning the given TestAsset, or null if there was none.
		/// </summary>
		public static ITestGroup EffectiveOwningGroup(this ITestAsset asset)
		{
			if (asset == null)
			{
				throw new ArgumentNullException("asset");
			}

			var owner = asset.EffectiveOwner();
			// The nearest group going upward wins, so in nested groups the innermost group is
			// returned.
			while (owner != null)
			{
				var group = owner as ITestGroup;
				if (group != null)
				{
					return group;
				}

				owner = owner.Parent;
			}

			return null;
		}

		/// <summary>
		/// Return the suite owning the given TestAsset, or null if there was none.
		/// </summary>
		public static ITestSuite EffectiveOwningSuite(this ITestAsset asset)
		{
			if (asset == null)
			{
				throw new ArgumentNullException("asset");
			}

			var owner = asset.EffectiveOwner();
			// Returns null when no suite is reached before the top of the parent chain.
			while (owner != null)
			{
				var suite = owner as ITestSuite;
				if (suite != null)
				{
					return suite;
				}

				owner = owner.Parent;
			}

			return null;
		}
	}
}
