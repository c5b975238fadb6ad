/*
 * Registers the blank wizard under "Blank" in the miscellaneous category with no icon, creating a
 * new BlankTestSuiteWizard each time.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Composition;

namespace GarbeNix.LegiTest.Core.Wizards
{
    public class BlankTestSuiteWizardFactory : TestSuiteWizardFactory
    {
        public BlankTestSuiteWizardFactory() : base("Blank", MiscellaneousTestCategory.Instance, () => new BlankTestSuiteWizard(), null) { }

        /// <summary>
        /// String conversion returns the factory's Name.
        /// </summary>
        public override string ToString()
        {
            return this.Name;
        }       
    }
}
