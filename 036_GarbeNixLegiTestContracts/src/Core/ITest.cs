using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Defines a single executable instance of a test within a test group.
	/// </summary>
	// ReSharper disable once InconsistentNaming
	public interface ITest : IXElementSerializable, ITestActionContainer, ITestAssetContainer, ITestObject, INotifyPropertyChanged, INamedComponent, ICoverageTargetContainer, IAnnotationTarget
	{
		/// <summary>
		/// Gets or sets a symbol defined by the user that defines execution eligibility for this element.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flag", Justification = "Term is appropriate.")]
		string ConditionFlag { get; set; }

		/// <summary>
		/// The collection of test actions to be done before the execution tracks are executed.
		/// </summary>
		INotifiableList<ITestStepAction> InitializationSteps { get; }

		/// <summary>
		/// The collection of tracks that consist of the meat of the test.
		/// </summary>
		INotifiableList<ITestExecutionTrack> ExecutionTracks { get; }

		/// <summary>
		/// The collection of assertions that act as the point of the test.
		/// </summary>
		INotifiableList<ITestAssertion> Assertions { get; }

		/// <summary>
		/// The collection of test actions to be done after the execution tracks have executed.
		/// </summary>
		INotifiableList<ITestStepAction> TeardownSteps { get; }

		/// <summary>
		/// The test group that contains this test.
		/// </summary>
		ITestGroup OwningGroup { get; set; }

		/// <summary>
		/// Gets the collection of quick fix groups.
		/// </summary>
		INotifiableList<IQuickFixGroup> QuickFixGroups { get; }

		/// <summary>
		/// The value for the maximum degree of parallelism for this test.
		/// </summary>
		int MaxDegreeOfParallelism { get; set; }

		/// <summary>
		/// Data source that drives this test with rows from a query, used as parameter replacement
		/// values.
		/// </summary>
		IDataDrivenDataTarget DataTarget { get; }
	}
}
