/*
 * Object type tests for filters, with Description text written as phrase fragments such as "is
 * parented by". The last two members combine the direct check and the parent check, one with or
 * and one with and.
 */
using System;
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations.Filtering
{
    [Serializable()]
    public enum FilterObjectTypeMatchType
    {
        [Description("is")]
        Is,
        [Description("is not")]
        IsNot,
        [Description("is parented by")]
        IsParentedBy,
        [Description("is not parented by")]
        IsNotParentedBy,
        [Description("is or is parented by")]
        IsOrIsParentedBy,
        [Description("is not and is not parented by")]
        IsNotAndIsNotParentedBy
    }
}
