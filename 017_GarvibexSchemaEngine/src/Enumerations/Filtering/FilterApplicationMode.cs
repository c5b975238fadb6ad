/*
 * Whether a filter keeps only matching objects or excludes them; Description attributes hold the
 * display text.
 */
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations.Filtering
{
    public enum FilterApplicationMode
    {
        [Description("Include only matching objects")]
        IncludeOnlyMatchingObjects,
        [Description("Exclude matching objects")]
        ExcludeMatchingObjects
    }
}
