namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    using GarbeNix.Common.Sql.Attributes;

    /// <summary>
    /// Denotes the operation type of a schema element.
    /// </summary>
    public enum OperationType
    {
        /// <summary>
        /// All.
        /// </summary>
        All,
        /// <summary>
        /// After insert.
        /// </summary>
        [SqlAttribute("AFTER INSERT")]
        AfterInsert,
        /// <summary>
        /// After Update.
        /// </summary>
        [SqlAttribute("AFTER UPDATE")]
        AfterUpdate,
        /// <summary>
        /// Before Update.
        /// </summary>
        [SqlAttribute("BEFORE UPDATE")]
        BeforeUpdate,
        /// <summary>
        /// Before Delete
        /// </summary>
        [SqlAttribute("BEFORE DELETE")] BeforeDelete
    }
}
