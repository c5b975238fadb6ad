/*
 * Declares a test group: a serializable container of tests, assets and actions that keeps separate
 * step lists for group and test initialization and teardown, holds quick-fix groups and a
 * condition flag, and belongs to one suite.
 */
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestGroup : IXElementSerializable, ITestActionContainer, ITestAssetContainer, ITestObject, ICoverageTargetContainer, IAnnotationTarget
	{
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId="Flag", Justification="Term is appropriate.")]
		string ConditionFlag { get; set; }

		INotifiableList<ITestStepAction> GroupInitializationSteps { get; }
		INotifiableList<ITestStepAction> TestInitializationSteps { get; }
		INotifiableList<ITest> Tests { get; }
		INotifiableList<ITestStepAction> TestTeardownSteps { get; }
		INotifiableList<ITestStepAction> GroupTeardownSteps { get; }
		INotifiableList<IQuickFixGroup> QuickFixGroups { get; }

		ITestSuite OwningSuite { get; set; }
	}
}
