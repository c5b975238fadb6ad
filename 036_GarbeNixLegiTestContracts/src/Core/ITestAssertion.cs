/*
 * Declares an assertion: a test element that lists the resource keys it inspects and the assert
 * values it emits.
 */
using System.Collections.Generic;
using System.CodeDom;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestAssertion : ITestElement, IAnnotationTarget
	{
		IEnumerable<string> InspectedResourceKeys { get; }
		IEnumerable<ITestAssertValue> EmittedAssertValues { get; }

		bool IsRethrowDisabled { get; }
	}
}
