namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
    /// <summary>
    /// An enumeration specifying the pages available in the StaticGridDataSourceEditor.
    /// </summary>
    public enum StaticGridDataSourceEditorPage
    {
        /// <summary>
        /// The "catch-all" configuration page. The user can add or remove columns from this grid.
        /// </summary>
        ConfigureColumns,

        /// <summary>
        /// The user is configuring a new column and constraints on how it will receive data.
        /// </summary>
        AddColumn,

        /// <summary>
        /// The user is editing the data. This can be kickstarted by running a prober.
        /// </summary>
        EditData
    }
}
