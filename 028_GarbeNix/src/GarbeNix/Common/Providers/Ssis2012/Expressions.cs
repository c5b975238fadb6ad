namespace GarbeNix.Common.Providers.Ssis2012
{
    using System.Collections.Generic;
    using GarbeNix.Common.Providers.Ssis2017;

    /// <summary>
    /// The property expressions of one object, in the order they were read (filtered out of a tree by its
    /// type name, GarbeNix.Common.Providers.Ssis2012.Expressions).
    /// </summary>
    internal class Expressions : List<PropertyExpression>
    {
    }
}
