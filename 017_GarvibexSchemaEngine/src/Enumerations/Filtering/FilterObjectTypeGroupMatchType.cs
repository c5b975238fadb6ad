/*
 * Whether an object type must belong to a group or not; the Description text reads as a phrase
 * fragment.
 */
using System;
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations.Filtering
{
    [Serializable()]
    public enum FilterObjectTypeGroupMatchType
    {
        [Description("belongs to")]
        BelongsTo,
        [Description("does not belong to")]
        DoesNotBelongTo
    }
}
