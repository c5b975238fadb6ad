/*
 * Flag tests on TestSuiteWizardTypes, each reporting whether a value shares any bit with one named
 * flag, so a combined value can answer true for several of them.
 */
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    /// <summary>
    /// Extensions to the test suite wizard type flag-based enumeration.
    /// </summary>
    public static class TestSuiteWizardTypeExtensions
    {
        public static bool IsTestModifier(this TestSuiteWizardTypes type)
        {
            // A value that combines TestModifier with other flags still returns true here; the
            // other three methods follow the same pattern.
            return (type & TestSuiteWizardTypes.TestModifier) > 0;
        }

        public static bool IsTestGroupModifier(this TestSuiteWizardTypes type)
        {
            return (type & TestSuiteWizardTypes.TestGroupModifier) > 0;
        }

        public static bool IsTestSuiteModifier(this TestSuiteWizardTypes type)
        {
            return (type & TestSuiteWizardTypes.TestSuiteModifier) > 0;
        }

        public static bool IsTestSuiteCreator(this TestSuiteWizardTypes type)
        {
            return (type & TestSuiteWizardTypes.TestSuiteCreator) > 0;
        }
    }
}
