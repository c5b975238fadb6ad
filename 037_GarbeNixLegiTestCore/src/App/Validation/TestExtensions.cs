namespace App.Validation
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using GarbeNix.Common.Helper;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Core.Helper;

    /// <summary>
    /// The test extensions.
    /// </summary>
    internal static class TestExtensions
    {
        #region Public Methods and Operators

        /// <summary>
        /// Finds the test object with the given unique id.
        /// </summary>
        /// <param name="test">
        /// The test.
        /// </param>
        /// <param name="uniqueId">
        /// The unique id.
        /// </param>
        /// <returns>
        /// The test object, or null if none matches.
        /// </returns>
        public static ITestObject FindTestObject(this ITest test, Guid uniqueId)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            if (test.UniqueId == uniqueId)
            {
                return test;
            }

            var asset = test.Assets.FirstOrDefault(a => a.UniqueId == uniqueId);
            if (asset != null)
            {
                return asset;
            }

            // The search order is initialization steps, then the steps of every execution track in
            // track order, then teardown steps. The first match wins, and later collections are
            // not enumerated once a match is found.
            ITestElement element = test.InitializationSteps.FirstOrDefault(x => x.UniqueId == uniqueId)
                                   ?? test.ExecutionTracks.SelectMany(x => x.Steps).FirstOrDefault(x => x.UniqueId == uniqueId)
                                   ?? test.TeardownSteps.FirstOrDefault(x => x.UniqueId == uniqueId);

            // Steps are searched before assertions, so if a step and an assertion share an id, the
            // step is returned. A null result means no part of this test matches. Owning groups
            // are not searched here.
            return element ?? test.Assertions.FirstOrDefault(x => x.UniqueId == uniqueId);
        }

        /// <summary>
        /// Adds the all elements.
        /// </summary>
        /// <param name="test">
        /// The test.
        /// </param>
        /// <param name="elements">
        /// The elements.
        /// </param>
        public static void AddAllElements(this ITest test, ICollection<ITestElement> elements)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            // Elements are appended in the order initialization, execution tracks, assertions,
            // teardown. Assertions come before teardown here, unlike the search order in
            // FindTestObject. Existing items in the collection are kept, and nothing stops
            // duplicates.
            test.InitializationSteps.Each(elements.Add);
            test.ExecutionTracks.SelectMany(x => x.Steps).Each(elements.Add);
            test.Assertions.Each(elements.Add);
            test.TeardownSteps.Each(elements.Add);
        }

        /// <summary>
        /// Finds the asset.
        /// </summary>
        /// <param name="test">
        /// The test.
        /// </param>
        /// <param name="uniqueId">
        /// The unique id.
        /// </param>
        /// <returns>
        /// The asset, or null if none matches.
        /// </returns>
        public static ITestAsset FindAsset(this ITest test, Guid uniqueId)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            var asset = test.Assets.Get(uniqueId);
            if (asset != null)
            {
                return asset;
            }

            // A test without an owning group only sees its own assets, so the result is null.
            if (test.OwningGroup == null)
            {
                return null;
            }

            // Assets of the test itself take precedence over same-id assets found through the
            // owning group.
            return TestGroupExtensions.GetAsset(test.OwningGroup, uniqueId);
        }

        #endregion
    }
}
