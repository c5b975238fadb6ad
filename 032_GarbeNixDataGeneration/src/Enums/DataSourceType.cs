namespace GarbeNix.DataGeneration.Enums
{
    /// <summary>
    /// An enum specifying the different data source options.
    /// </summary>
    public enum DataSourceType
    {
        /// <summary>
        /// Unknown is 0, the default for an unset field, and CreateNewDataSource rejects it with
        /// ArgumentOutOfRangeException.
        /// </summary>
        Unknown = 0,
        SqlServer,
        Oracle,
        OleDb,
        Odbc,
        FlatFile
    }
}
