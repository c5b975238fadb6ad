/*
 * Text comparisons for filters, each positive test followed by its negation, so every even value
 * is a test and the next odd value is its opposite, e.g. Contains is 0 and DoesNotContain is 1.
 * Descriptions read as phrase fragments such as "begins with".
 */
using System;
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations.Filtering
{
    [Serializable()]
    public enum FilterTextMatchType
    {
        [Description("contains")]
        Contains,
        [Description("does not contain")]
        DoesNotContain,
        [Description("is")]
        Is,
        [Description("is not")]
        IsNot,
        [Description("begins with")]
        BeginsWith,
        [Description("does not begin with")]
        DoesNotBeginWith,
        [Description("ends with")]
        EndsWith,
        [Description("does not end with")]
        DoesNotEndWith,
        [Description("matches regular expression")]
        MatchesRegularExpression,
        [Description("does not match regular expression")]
        DoesNotMatchRegularExpression
    }
}
