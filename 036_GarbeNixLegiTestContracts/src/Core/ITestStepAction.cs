/*
 * Declares a step action: a test element within one group that lists the test resources it
 * generates.
 */
using System.Collections.Generic;
using System.CodeDom;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestStepAction : ITestElement, IAnnotationTarget
	{
		IEnumerable<ITestResource> GeneratedTestResources { get; }

		ITestGroup OwningGroup { get; set; }
	}
}
