/*
 * Declares one generated output with a name, path and kind.
 */
namespace GarbeNix.LegiTest.Contracts.Generation
{
	public interface IGeneratedItem
	{
		string Name { get; }
		string Path { get; }
		GeneratedItemType ItemType { get; }
	}
}
