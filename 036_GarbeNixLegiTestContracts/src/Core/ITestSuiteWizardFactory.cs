/*
 * Declares a factory that creates a wizard and describes it by name, category, wizard type flags
 * and icon geometry.
 */
using System.Windows.Media;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuiteWizardFactory
	{
		string Name { get; }
		ITestCategory TestCategory { get; }

		ITestSuiteWizard CreateWizard();

		TestSuiteWizardTypes WizardType { get; }
		Geometry IconGeometry { get; }
	}
}
