/*
 * Lists foreign key referential actions, each tagged through SqlAttribute with its SQL keyword
 * text, such as SET NULL for SetNull.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    using GarbeNix.Common.Sql.Attributes;

    [System.SerializableAttribute]
    public enum ForeignKeyReferentialAction
    {
        [SqlAttribute("NO ACTION")]
        NoAction,
        [SqlAttribute("CASCADE")]
        Cascade,
        [SqlAttribute("SET NULL")]
        SetNull,
        [SqlAttribute("SET DEFAULT")]
        SetDefault
    }
}
