using System;

namespace GarbeNix.Common.Sql.DataGrid
{
    /// <summary>
    ///     Enumeration used to specify which language to generate the file classes.
    /// </summary>
    [Serializable]
    public enum ClassLanguageSelection
    {
        /// <summary>
        ///     Generate the classes in C#.
        /// </summary>
        CSharp = 0,

        /// <summary>
        ///     Generate the classes in Visual Basic.
        /// </summary>
        VBNet = 1
    }

    /// <summary>
    ///     Enumerates all possible results from the GridFill method
    /// </summary>
    public enum GridFillResult
    {
        /// <summary>
        ///     A Query has successfully completed, and the Metadata has been retrieved, but there are no rows returned.
        /// </summary>
        MetadataRetrieved = 0,

        /// <summary>
        ///     A Query has successfully completed
        /// </summary>
        GridFilled,

        /// <summary>
        ///     The maximum rows has been achieved
        /// </summary>
        MaximumReached
    }
}
