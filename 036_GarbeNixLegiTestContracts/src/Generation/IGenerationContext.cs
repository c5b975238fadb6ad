/*
 * Declares generation settings: the test resources in scope, and whether code is static and may
 * assert.
 */
using System.CodeDom;

namespace GarbeNix.LegiTest.Contracts.Generation
{
	public interface IGenerationContext
	{
		ITestResources TestResources { get; }
		bool IsStatic { get; }
		bool CanAssert { get; }
	}
}
