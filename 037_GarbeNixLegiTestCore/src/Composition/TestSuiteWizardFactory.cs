using System;
using System.Globalization;
using System.Windows.Media;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Composition
{
    /// <summary>
    /// Provides a factory to service creation of test suite wizard instances.
    /// </summary>
    public class TestSuiteWizardFactory : ITestSuiteWizardFactory
    {
        /// <summary>
        /// Private storage for the <see cref="CreateWizard"/> function that instantiates a <see cref="ITestSuiteWizard"/>.
        /// </summary>
        readonly Func<ITestSuiteWizard> _createWizard;

        /// <summary>
        /// Private storage for the <see cref="Name"/> property.
        /// </summary>
        readonly string _name;

        /// <summary>
        /// Private storage for the <see cref="TestCategory"/> property.
        /// </summary>
        readonly ITestCategory _testCategory;

        /// <summary>
        /// Initializes a new instance of the <see cref="TestSuiteWizardFactory"/> class.
        /// </summary>
        /// <param name="name">The name of the wizard.</param>
        /// <param name="testCategory">The test category to be assigned the generated test suite.</param>
        /// <param name="factory">A function that returns an <see cref="ITestSuiteWizard"/> instance.</param>
        /// <param name="iconGeometry">The geometry (geometry ontology string) to display.</param>
        public TestSuiteWizardFactory(string name, ITestCategory testCategory, Func<ITestSuiteWizard> factory, string iconGeometry)
        {
            // Whitespace-only names are rejected as well as null ones, though both raise
            // ArgumentNullException.
            if (string.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentNullException("name");
            }

            if (testCategory == null)
            {
                throw new ArgumentNullException("testCategory");
            }

            if (factory == null)
            {
                throw new ArgumentNullException("factory");
            }

            _createWizard = factory;
            _name = name;
            _testCategory = testCategory;
            // A blank geometry string maps to the empty geometry; a non-blank string that fails to
            // parse throws from Geometry.Parse during construction.
            IconGeometry = string.IsNullOrWhiteSpace(iconGeometry) ? Geometry.Empty : Geometry.Parse(iconGeometry);

            // A throwaway instance is created only to inspect which wizard interfaces it
            // implements; CreateWizard builds a new one each time.
            var instance = factory();
            var modifierWizard = instance as ITestSuiteModifierWizard;
            WizardType = TestSuiteWizardTypes.None;
            if (modifierWizard != null)
            {
                // Flags are combined, so one wizard can be both a creator and a modifier; a
                // modifier needs either a target group or a target suite, never both.
                WizardType |= modifierWizard.RequiresTargetGroup
                    ? TestSuiteWizardTypes.TestGroupModifier
                    : TestSuiteWizardTypes.TestSuiteModifier;
            }

            if (instance is ITestSuiteCreatorWizard)
            {
                WizardType |= TestSuiteWizardTypes.TestSuiteCreator;
            }

            if (instance is ITestModifierWizard)
            {
                WizardType |= TestSuiteWizardTypes.TestModifier;
            }
        }

        /// <summary>
        /// Gets the name of the wizard, which will be shown to the user.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Gets the test category.
        /// </summary>
        /// <value>The test category.</value>
        public ITestCategory TestCategory
        {
            get { return _testCategory; }
        }

        /// <summary>
        /// Gets the geometry ontology string for the icon to use.
        /// </summary>
        /// <remarks>
        /// Refer to http://technet.microsoft.com/en-us/library/ms752293.aspx for geometry syntax information.
        /// </remarks>
        /// <value>The icon geometry string.</value>
        public Geometry IconGeometry { get; }

        /// <summary>
        /// Creates the wizard.
        /// </summary>
        /// <returns>An instance of the test suite wizard that performs the work.</returns>
        public ITestSuiteWizard CreateWizard()
        {
            return _createWizard();
        }

        /// <summary>
        /// Gets the type of the wizard.
        /// </summary>
        /// <value>The type of the wizard.</value>
        public TestSuiteWizardTypes WizardType { get; }

        /// <summary>
        /// Returns a <see cref="string"/> that represents the current <see cref="object"/>.
        /// </summary>
        /// <returns>
        /// A <see cref="string"/> that represents the current <see cref="object"/>.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override string ToString()
        {
            // TestCategory was checked for null in the constructor, so this format never
            // dereferences null.
            return string.Format(CultureInfo.CurrentCulture, "{0}: {1}", TestCategory.Name, Name);
        }
    }
}
