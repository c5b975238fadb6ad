namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
    /// <summary>
    /// An enumeration specifying the pages available in the StackedSourceDataSourceEditor.
    /// </summary>
    public enum StackedDataSourceEditorPage
    {
        /// <summary>
        /// The start page. The user can choose to create a new source or edit an existing one.
        /// </summary>
        Home,

        /// <summary>
        /// The user chooses a new source. Said source is added at the top of the stack and the editor assumes
        /// that the newly top source is the one being edited (regardless of whether it existed before this
        /// navigation occurred).
        /// </summary>
        ChooseNewSource,

        /// <summary>
        /// The user configures the selected data source.
        /// </summary>
        ConfigureNewSource
    }
}
