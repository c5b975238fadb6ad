/*
 * Lists the five kinds of location an SSIS package can come from.
 */
namespace GarbeNix.UI.Sql.Enums
{
	public enum SsisLocationType
	{
		File,
		Directory,
		SqlServer,
		PackageStore,
		Catalog
	}
}
