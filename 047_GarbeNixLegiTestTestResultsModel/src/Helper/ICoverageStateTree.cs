/*
 * A named coverage state whose enumeration yields its child nodes.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public interface ICoverageStateTree : IEnumerable<ICoverageStateTree>, ICoverageState
    {
        String Name { get; }
    }
}
