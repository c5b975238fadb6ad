/*
 * Lists the kinds of generated output: code, resources or an executable.
 */
namespace GarbeNix.LegiTest.Contracts.Generation
{
	public enum GeneratedItemType
	{
		Code,
		Resources,
		Executable
	}
}
