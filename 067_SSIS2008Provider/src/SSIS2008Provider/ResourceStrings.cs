namespace SSIS2008Provider
{
    /// <summary>
    /// Texts of the SSIS 2008 provider that the shared GarbeNix.UI.Sql string table does not hold.
    /// </summary>
    internal static class ResourceStrings
    {
        /// <summary>
        /// Name of the root of the object tree the reader builds.
        /// </summary>
        public static string SsisReader_Objects_Label => "SSIS Objects";
    }
}
