/*
 * Declares a wizard that exposes the suites it created.
 */
using System.Collections.Generic;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuiteCreatorWizard : ITestSuiteWizard
	{
		IEnumerable<ITestSuite> CreatedTestSuites { get; }
	}
}
