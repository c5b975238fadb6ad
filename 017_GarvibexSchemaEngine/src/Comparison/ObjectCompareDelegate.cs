/*
 * Signature of a comparison step over a left and a right SchemaContainer. It returns nothing and
 * reports by adding to the caller's difference list.
 */
using System.Collections.Generic;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;

namespace Garvibex.SchemaEngine.Comparison
{
    internal delegate void ObjectCompareDelegate
    (
        SchemaContainer leftContainer,
        SchemaContainer rightContainer,
        ComparisonOptions options,
        List < SchemaDifference > differenceList
    );
}
