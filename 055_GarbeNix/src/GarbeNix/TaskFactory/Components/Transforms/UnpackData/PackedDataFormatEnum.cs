namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData
{
    /// <summary>
    /// Packed data formats for the unpacked transform component
    /// </summary>
    public enum PackedDataFormatEnum
    {
        /// <summary>
        /// First Delimited Row has column names in it
        /// </summary>
        Delimited = 1,

        /// <summary>
        /// A JSON structured data
        /// </summary>
        Json    = 2,

        /// <summary>
        /// XML data
        /// </summary>
        Xml     = 3
    }
}
