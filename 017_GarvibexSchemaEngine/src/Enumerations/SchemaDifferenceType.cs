/*
 * Kinds of difference found between left and right sources, each with display text and an
 * OrderingKey number. Keys need not be unique: Differs and DBDiffers share 2, and OwnerDiffers and
 * NameDiffers share 3. None is declared first, with value 0, yet carries the highest key, 5.
 */
using System;
using GarbeNix.Common.Attributes;
using GarbeNix.Common.Sql.Attributes;
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable()]
    public enum SchemaDifferenceType
    {
        [OrderingKey(5)]
        [Description("Items with no differences")]
        None,
        [OrderingKey(0)]
        [Description("Items only in the left hand source")]
        ExistsOnlyInLeft,
        [OrderingKey(1)]
        [Description("Items only in the right hand source")]
        ExistsOnlyInRight,
        [OrderingKey(2)]
        [Description("Items that differ")]
        Differs,
        [OrderingKey(3)]
        [Description("Items that have a different owner")]
        OwnerDiffers,
        [OrderingKey(3)]
        [Description("Items that have a different name")]
        NameDiffers,
        [OrderingKey(4)]
        [Description("Items that belong to a different schema")]
        SchemaDiffers,
        [OrderingKey(2)]
        [Description("Items whose definitions differ only in white space")]
        DBDiffers
    }
}
