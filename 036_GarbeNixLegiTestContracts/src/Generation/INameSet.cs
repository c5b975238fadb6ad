/*
 * Declares a source of unique names derived from a requested name.
 */
namespace GarbeNix.LegiTest.Contracts.Generation
{
	public interface INameSet
	{
		string GetUniqueName(string name);
	}
}
