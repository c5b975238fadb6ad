using System.Collections.Generic;

namespace SSIS2008Provider
{
    /// <summary>
    /// The property expressions of one object, in the order they were read (filtered out of a tree by
    /// its type name, SSIS2008Provider.Expressions).
    /// </summary>
    internal class Expressions : List<GarbeNix.Common.Providers.Ssis2017.PropertyExpression>
    {
    }
}
