/*
 * Declares a category that exposes only its name.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestCategory
	{
		string Name { get; }
	}
}
