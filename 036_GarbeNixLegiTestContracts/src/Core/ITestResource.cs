/*
 * Declares a keyed, typed resource tied to the element that emits it, with a flag for data-driven
 * elements.
 */
using System.CodeDom;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestResource
	{
		string ResourceKey { get; }
		string TypeName { get; }
		string TypeFriendlyName { get; }
		ITestElement EmittingElement { get; }
		bool IsDataDrivenElement { get; }
	}
}
