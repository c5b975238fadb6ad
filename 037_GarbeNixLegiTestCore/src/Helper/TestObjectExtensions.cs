using System;

using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// Provides extension methods specific to being an <see cref="ITestObject"/>.
	/// </summary>
	public static class TestObjectExtensions
	{
		/// <summary>
		/// Gets the effective owning <see cref="ITest"/> for the <paramref name="testObject"/>.
		/// </summary>
		/// <param name="testObject">This <see cref="ITestObject"/>.</param>
		/// <returns>
		/// The effective owning <see cref="ITest"/> for the <paramref name="testObject"/>.
		/// </returns>
		public static ITest EffectiveOwningTest(this ITestObject testObject)
		{
			// A step action or assertion reports its own test; an asset defers to its own lookup;
			// a group or suite sits above any test, so the result is null.
			return Switch(
				testObject,
				cTestAction => cTestAction.OwningTest,
				assertion => assertion.OwningTest,
				adapter => adapter.EffectiveOwningTest(),
				test => test,
				group => null,
				suite => null);
		}

		/// <summary>
		/// Gets the effective owning <see cref="ITestGroup"/> for the <paramref name="testObject"/>.
		/// </summary>
		/// <param name="testObject">This <see cref="ITestObject"/>.</param>
		/// <returns>
		/// The effective owning <see cref="ITestGroup"/> for the <paramref name="testObject"/>.
		/// </returns>
		public static ITestGroup EffectiveOwningGroup(this ITestObject testObject)
		{
			// A test may have no group, in which case this returns null; a suite is above every
			// group, so it yields null.
			return Switch(
				testObject,
				cTestAction => cTestAction.EffectiveOwningGroup(),
				assertion => assertion.EffectiveOwningGroup(),
				adapter => adapter.EffectiveOwningGroup(),
				test => test.OwningGroup,
				group => group,
				suite => null);
		}

		/// <summary>
		/// Gets the effective owning <see cref="ITestSuite"/> for the <paramref name="testObject"/>.
		/// </summary>
		/// <param name="testObject">This <see cref="ITestObject"/>.</param>
		/// <returns>
		/// The effective owning <see cref="ITestSuite"/> for the <paramref name="testObject"/>.
		/// </returns>
		public static ITestSuite EffectiveOwningSuite(this ITestObject testObject)
		{
			// The null-conditional covers a test with no owning group, so a detached test gives
			// null rather than throwing.
			return Switch(
				testObject,
				cTestAction => cTestAction.EffectiveOwningSuite(),
				assertion => assertion.EffectiveOwningSuite(),
				adapter => adapter.EffectiveOwningSuite(),
				test => test.OwningGroup?.OwningSuite,
				group => group.OwningSuite,
				suite => suite);
		}

		/// <summary>
		/// Dispatches the <paramref name="testObject"/> to the function matching its kind.
		/// </summary>
		/// <typeparam name="TResult">The result type.</typeparam>
		/// <param name="testObject">The test object to dispatch.</param>
		/// <param name="stepActionFunc">Applied when the object is an <see cref="ITestStepAction"/>.</param>
		/// <param name="assertionFunc">Applied when the object is an <see cref="ITestAssertion"/>.</param>
		/// <param name="assetFunc">Applied when the object is an <see cref="ITestAsset"/>.</param>
		/// <param name="testFunc">Applied when the object is an <see cref="ITest"/>.</param>
		/// <param name="groupFunc">Applied when the object is an <see cref="ITestGroup"/>.</param>
		/// <param name="suiteFunc">Applied when the object is an <see cref="ITestSuite"/>.</param>
		/// <returns>The result of the matching function, or the default value if none matches.</returns>
		private static TResult Switch<TResult>(
			ITestObject testObject,
			Func<ITestStepAction, TResult> stepActionFunc,
			Func<ITestAssertion, TResult> assertionFunc,
			Func<ITestAsset, TResult> assetFunc,
			Func<ITest, TResult> testFunc,
			Func<ITestGroup, TResult> groupFunc,
			Func<ITestSuite, TResult> suiteFunc)
		{
			if (testObject == null)
			{
				throw new ArgumentNullException("testObject");
			}

			// The checks run from the most specific kind to the least, and the first match wins.
			// An object that implements more than one of these interfaces is handled as the
			// earliest, so reordering the checks changes the results.
			var stepAction = testObject as ITestStepAction;
			if (stepAction != null)
			{
				return stepActionFunc(stepAction);
			}

			var assertion = testObject as ITestAssertion;
			if (assertion != null)
			{
				return assertionFunc(assertion);
			}

			var asset = testObject as ITestAsset;
			if (asset != null)
			{
				return assetFunc(asset);
			}

			var test = testObject as ITest;
			if (test != null)
			{
				return testFunc(test);
			}

			var group = testObject as ITestGroup;
			if (group != null)
			{
				return groupFunc(group);
			}

			var suite = testObject as ITestSuite;
			if (suite != null)
			{
				return suiteFunc(suite);
			}

			// An object of none of these kinds yields null for the reference results used here,
			// not an exception.
			return default(TResult);
		}
	}
}
