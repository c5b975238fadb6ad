/*
 * Data compression settings, each tied by its Sql attribute to a keyword such as PAGE; values run
 * from 0 for None to 4 for ColumnStoreArchive.
 */
using System;
using GarbeNix.Common.Sql.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable()]
    public enum DataCompression
    {
        [Sql("NONE")]
        None,
        [Sql("ROW")]
        Row,
        [Sql("PAGE")]
        Page,
        [Sql("COLUMNSTORE")]
        ColumnStore,
        [Sql("COLUMNSTORE_ARCHIVE")]
        ColumnStoreArchive
    }
}
