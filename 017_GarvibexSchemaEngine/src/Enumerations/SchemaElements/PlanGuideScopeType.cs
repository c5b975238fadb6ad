/*
 * Lists plan guide scopes, each tagged with its SQL text written as a Unicode string literal.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    using GarbeNix.Common.Sql.Attributes;

    [System.SerializableAttribute]
    public enum PlanGuideScopeType
    {
        /// <summary>
        /// Numbering starts at 1, so a zero value matches no member.
        /// </summary>
        [SqlAttribute("N'OBJECT'")]
        Object = 1,
        [SqlAttribute("N'SQL'")]
        Sql,
        [SqlAttribute("N'TEMPLATE'")]
        Template
    }
}
