namespace PackageCrypto
{
    /// <summary>
    /// The package diagram style the SSIS 2008 reader draws with: the base renderer's colours and
    /// nodes with square corners.
    /// </summary>
    internal class SquareBorderNodeStyle : PackageItemRenderer
    {
        public SquareBorderNodeStyle()
        {
            CornerRadius = 0;
        }
    }
}
