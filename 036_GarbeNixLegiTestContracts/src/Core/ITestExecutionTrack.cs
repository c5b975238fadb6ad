/*
 * Declares a serializable, ordered list of step actions owned by one test.
 */
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestExecutionTrack : ITestObject, IXElementSerializable
	{
		INotifiableList<ITestStepAction> Steps { get; }

		ITest OwningTest { get; set; }
	}
}
