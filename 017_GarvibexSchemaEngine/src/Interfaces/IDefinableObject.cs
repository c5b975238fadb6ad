namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Defines an object that can be defined with Transact-SQL.
    /// </summary>
    public interface IDefinableObject : IEntry
    {
        /// <summary>
        /// Gets a value indicating whether or not this object requires ANSI NULL and QUOTED IDENTIFIER settings to be set.
        /// </summary>
        bool RequiresAnsiNullQuotedIdentifierSettings { get; }

        /// <summary>
        /// Gets or sets the Transact-SQL code definition that encapsulates this object.
        /// </summary>
        string Definition { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not the <c>SET ANSI_NULLS</c> value was on when this object was created.
        /// </summary>
        bool UsesAnsiNulls { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not the <c>SET QUOTED_IDENTIFIER</c> value was on when this object was created.
        /// </summary>
        bool UsesQuotedIdentifier { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not this object is <c>WITH SCHEMA BINDING</c>.
        /// </summary>
        bool IsSchemaBound { get; set; }

        /// <summary>
        /// The CREATE statement clause for this object.
        /// </summary>
        string CreateClause { get; }
        
        /// <summary>
        /// Gets a value indicating whether or not this object contains or references a full-text index object.
        /// </summary>
        bool ContainsFullTextIndexReference { get; set; }
    }
}
