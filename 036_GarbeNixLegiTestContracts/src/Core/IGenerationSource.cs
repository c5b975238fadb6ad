/*
 * Produces CodeDOM statements for a test suite container, given a generation context.
 */
using System.CodeDom;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface IGenerationSource
	{
		IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context);
	}
}
