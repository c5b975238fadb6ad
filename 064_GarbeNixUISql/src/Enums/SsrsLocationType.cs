/*
 * Lists the four kinds of location an SSRS report can come from.
 */
namespace GarbeNix.UI.Sql.Enums
{
	public enum SsrsLocationType
	{
		FileSystem,
		Directory,
		WebService,
		SharePointWebService
	}
}
