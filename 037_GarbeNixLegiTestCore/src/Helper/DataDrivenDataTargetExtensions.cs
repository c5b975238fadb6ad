using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// The Data Driven Data Target Extensions
    /// </summary>
    public static class DataDrivenDataTargetExtensions
    {
        /// <summary>
        /// Effective owning group of a data driven test data source.  This provides a way to determine the <c>TestGroup</c> of something
        /// even if it is somewhat indirect (i.e., such as having a source that is either directly owned by a test or by a BDD step.
        /// </summary>
        /// <param name="testObject">Test object.</param>
        /// <returns>An effective test group owner.</returns>
        public static ITestGroup EffectiveOwningGroup(this IDataDrivenDataTarget testObject)
        {
            // Returns null when the target, its owning test or that test's group is missing.
            return testObject?.OwningTest?.OwningGroup;
        }

        /// <summary>
        /// Effective owning suite of a data driven test data source.  This provides a way to determine the <c>TestSuite</c> of something
        /// even if it is somewhat indirect (i.e., such as having a source that is either directly owned by a test or by a BDD step.
        /// </summary>
        /// <param name="testObject">Test object.</param>
        /// <returns>An effective test suite owner.</returns>
        public static ITestSuite EffectiveOwningSuite(this IDataDrivenDataTarget testObject)
        {
            // Any null link in target, test or group gives null instead of throwing.
            var test = testObject?.OwningTest;
            if (null == test)
            {
                return null;
            }
            return test.OwningGroup?.OwningSuite;
        }
    }
}
