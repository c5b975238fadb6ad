namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    using GarbeNix.Common.Sql.Attributes;

    /// <summary>
    /// Denotes the predicate type of a schema element.
    /// </summary>
    public enum PredicateType
    {
        /// <summary>
        /// Filter.
        /// </summary>
        [SqlAttribute("FILTER")]
        Filter,
        /// <summary>
        /// Block.
        /// </summary>
        [SqlAttribute("BLOCK")]
        Block
    }
}
